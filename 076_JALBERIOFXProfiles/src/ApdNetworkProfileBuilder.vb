' Builds a network profile from an XML profile element. It reads the Name and Description
' children, creates the NetworkProfile, and then fills it with network variables from the NVs
' element and configuration properties from the CPs element. Each item's type comes from
' moSNVTTypeBuilder. Keys and point keys are assigned as items are added, with one point counter
' shared by NVs and then CPs and reset at the start of every build. After both lists are filled,
' every CP that has a type is reset to its default.
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Utilities
Imports JALBERIO.FX.Types
Imports System.Xml


Namespace JALBERIO.FX.Profiles

    Public Class ApdNetworkProfileBuilder
        Inherits NetworkProfileBuilder


#Region " Constants "

        Private Const XML_ELEM_NAME As String = "Name"
        Private Const XML_ELEM_DESCRIPTION As String = "Description"

        '@see Rev. F NID doc
        Private Const XML_ELEM_PROGRAM_ID As String = "ProgramID"
        Private Const XML_ELEM_SD_STRING As String = "SDString"
        Private Const XML_ELEM_USER_CP_FILE As String = "UserCPFile"
        Private Const XML_ELEM_FILE_TYPE_II_VERSION As String = "FileTypeIIVersion"
        Private Const XML_ELEM_SNDHRTBT As String = "SndHrtBt"
        Private Const XML_ELEM_RCVHRTBT As String = "RcvHrtBt"
        Private Const XML_ELEM_NVs As String = "NVs"
        Private Const XML_ELEM_DIRECTION As String = "Direction"
        Private Const XML_ELEM_RCV_HRT_BT_ENABLE As String = "RcvHrtBtEnable"
        Private Const XML_ELEM_VISIBLE As String = "Visible"
        Private Const XML_ELEM_MANDATORY As String = "Mandatory"
        Private Const XML_ELEM_SNVT_TYPE As String = "SNVTType"
        Private Const XML_ELEM_SISD As String = "SISD"
        Private Const XML_ELEM_CPs As String = "CPs"
        Private Const XML_ELEM_VALUE As String = "Value"
        Private Const XML_ELEM_FIELDS As String = "Fields"

        ' @see Rev. I NID doc
        Private Const XML_ELEM_CONN_INDEX As String = "ConnectionIndex"
        Private Const XML_ELEM_X_POSITION As String = "X_Position"
        Private Const XML_ELEM_Y_POSITION As String = "Y_Position"
        Private Const XML_ELEM_LON_PRIORITY As String = "Priority"

        Private Const INV_DESC_TABLE_HIGH_BYTE As Byte = 142 '@see Section 3.4.8 page 37
        Private Const INV_SELF_DOC_FIRST_BYTE As Byte = 32 '@see Section 3.4.8 page 37
        Private Const INV_NV_NAME As String = "Unused"
        Private Const INV_SNVT_TYPE As Integer = 0
        Private Const BYTE_LENGHT As Integer = 8
        Private Const NULL_BYTE As Byte = 0

        ''' <summary>
        ''' Direction text is compared exactly and is case-sensitive: only "Input" makes an input
        ''' NV, and any other text, or a missing Direction element, makes an output NV.
        ''' </summary>
        Private Const DIRECTION_INPUT As String = "Input"
        Private Const DIRECTION_OUTPUT As String = "Output"

#End Region

#Region " Private variables "
        'Key RIC stored in network card
        Dim msName As String
        'To set the key for definitions and values.
        Dim mCountPoint As Integer
#End Region

#Region " Construction' "

        ''' <summary>
        ''' The type builder is passed to the base class, and moSNVTTypeBuilder is what InnerBuild
        ''' hands to the item builders.
        ''' </summary>
        Public Sub New(ByVal typeBuilder As TypeBuilderEx)
            MyBase.New(typeBuilder)
        End Sub

#End Region

#Region " Other Functions "

        ''' <summary>
        ''' Returns Nothing for a null element and otherwise always returns a NetworkProfile. Child
        ''' elements with no first child are skipped. If Name or Description appears more than once,
        ''' the last one wins, and if either is absent, Nothing is passed to the constructor.
        ''' </summary>
        Protected Overrides Function InnerBuild(ByVal profEl As System.Xml.XmlElement) As Object

            Dim sProfileName As String = Nothing
            Dim sDescription As String = Nothing
            Dim netProfile As NetworkProfile
            Dim networkNode As XmlNode
            Dim cpsNode As XmlNode
            Dim sProgramId As String = Nothing
            Dim sSDString As String = Nothing
            Dim sSNVTTypeStr As String = Nothing
            Dim sUserCPFile As String = Nothing

            ' The counter restarts at 1 on every build, so point keys run across NVs first and
            ' then CPs. For example, with 3 NVs and 2 CPs, the NVs get P1 to P3 and the CPs get P4
            ' and P5.
            mCountPoint = 1

            If (profEl Is Nothing) Then Return Nothing

            For Each node As XmlNode In profEl.ChildNodes
                If node.FirstChild IsNot Nothing Then

                    Select Case node.Name
                        Case XML_ELEM_NAME
                            'Initialize Device name.
                            sProfileName = node.FirstChild.Value
                        Case XML_ELEM_DESCRIPTION
                            'Initialize Device description
                            sDescription = node.FirstChild.Value
                    End Select
                End If
            Next

            'Creating a network Profile
            netProfile = New NetworkProfile(sProfileName, sDescription)

            'Fills the NVs of the network profile.
            networkNode = profEl.SelectSingleNode(String.Format("{0}{1}", "//", XML_ELEM_NVs))
            ' An XPath starting with "//" is absolute, so this matches the first NVs element
            ' anywhere in the owning document, not only inside profEl. When no such element
            ' exists, the profile simply has no NVs.
            If networkNode IsNot Nothing Then
                pBuildNVs(networkNode, moSNVTTypeBuilder, netProfile)
            End If

            'Fills the CPs of the network profile.
            cpsNode = profEl.SelectSingleNode(String.Format("{0}{1}", "//", XML_ELEM_CPs))
            ' The same absolute search is used for CPs. It runs after the NVs so that CP point
            ' keys continue from where the NV numbering stopped.
            If cpsNode IsNot Nothing Then
                pBuildCPs(cpsNode, moSNVTTypeBuilder, netProfile)
            End If

            ' This must run after pBuildCPs so that every added CP is included. ResetToDefault is
            ' therefore applied after the values assigned in pBuildCPItem.
            pSetValuesForCP(netProfile)

            Return netProfile
        End Function

        ''' <summary>
        ''' Each entry in profile.CPs is cast to NetworkCP, and a CP whose Type is Nothing is left
        ''' untouched. A null profile does nothing.
        ''' </summary>
        Private Sub pSetValuesForCP(ByVal profile As NetworkProfile)
            Dim oCPs As JALBERIO.Utilities.Collections.Generics.IReadOnlyList(Of INetworkItem)
            Dim oType As IType

            If profile IsNot Nothing Then
                oCPs = profile.CPs
                For Each oCP As NetworkCP In oCPs
                    oType = oCP.Type
                    If oType IsNot Nothing Then
                        oCP.ResetToDefault()
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Every child node of the NVs element becomes one NV. Its key is "P" plus the profile name
        ''' plus "\NVS\NV" plus a 1-based position. For example, the second NV of profile "Room"
        ''' gets key "PRoom\NVS\NV2", while its point key comes from the shared counter.
        ''' </summary>
        Private Sub pBuildNVs(ByVal nvsNode As XmlNode, ByVal typeBuilder As TypeBuilderEx, ByVal netProfile As NetworkProfile)
            Dim nCount As Integer
            Dim oNV As NetworkNV

            For Each oNode As XmlNode In nvsNode.ChildNodes
                oNV = pBuildNVItem(oNode, typeBuilder)
                nCount += 1
                CType(oNV, StructItem).Key = String.Concat("P", netProfile.Name, "\NVS\NV", CStr(nCount))
                oNV.PointKey = "P" & mCountPoint
                mCountPoint += 1
                netProfile.AddItem(oNV)
            Next
        End Sub

        ''' <summary>
        ''' This mirrors pBuildNVs but uses "\CPS\CP" in the key. Because CP numbering restarts at 1
        ''' here while the point counter keeps rising, the first CP of profile "Room" is
        ''' "PRoom\CPS\CP1" even though its point key may be P4.
        ''' </summary>
        Private Sub pBuildCPs(ByVal cpsNode As XmlNode, ByVal typeBuilder As TypeBuilderEx, ByVal netProfile As NetworkProfile)
            Dim nCount As Integer
            Dim oCP As NetworkCP

            For Each oNode As XmlNode In cpsNode.ChildNodes
                oCP = pBuildCPItem(oNode, typeBuilder)
                nCount += 1
                CType(oCP, StructItem).Key = String.Concat("P", netProfile.Name, "\CPS\CP", CStr(nCount))
                oCP.PointKey = "P" & mCountPoint
                mCountPoint += 1
                netProfile.AddItem(oCP)
            Next
        End Sub

        ''' <summary>
        ''' The element's own tag name becomes the NV name, and each child element is matched by its
        ''' tag. CBool, CShort and CInt parse the text, so "True" or "False" and plain integers are
        ''' expected. Missing elements keep their defaults of False, 0 or an empty string.
        ''' </summary>
        Private Function pBuildNVItem(ByVal nvNode As XmlNode, ByVal typeBuilder As TypeBuilderEx) As NetworkNV
            Dim bPriority As Boolean
            Dim sDirection As String = Nothing
            Dim bMandatory As Boolean
            Dim bVisible As Boolean
            Dim sName As String
            Dim oNV As NetworkNV
            Dim oType As JALBERIO.Common.Types.Type
            Dim nExportIndex As Short
            Dim sSISD As String = ""
            Dim sSNVTType As String = ""
            Dim nXLocation As Integer
            Dim nYLocation As Integer

            sName = nvNode.Name

            For Each node As XmlNode In nvNode.ChildNodes
                Select Case node.Name
                    Case XML_ELEM_DIRECTION
                        ' These cases read FirstChild.Value directly, so the element must contain
                        ' text. Among the NV fields, only SISD is allowed to be empty.
                        sDirection = node.FirstChild.Value
                    Case XML_ELEM_VISIBLE
                        bVisible = CBool(node.FirstChild.Value)
                    Case XML_ELEM_MANDATORY
                        bMandatory = CBool(node.FirstChild.Value)
                    Case XML_ELEM_SNVT_TYPE
                        sSNVTType = node.FirstChild.Value
                    Case XML_ELEM_LON_PRIORITY
                        bPriority = CBool(node.FirstChild.Value)
                    Case XML_ELEM_SISD
                        If node.FirstChild IsNot Nothing Then
                            sSISD = node.FirstChild.Value
                        End If
                    Case XML_ELEM_CONN_INDEX
                        nExportIndex = CShort(node.FirstChild.Value)
                    Case XML_ELEM_X_POSITION
                        nXLocation = CInt(node.FirstChild.Value)
                    Case XML_ELEM_Y_POSITION
                        nYLocation = CInt(node.FirstChild.Value)
                End Select
            Next

            ' When there is no SNVTType element, the empty string is what gets passed to the type
            ' builder.
            oType = typeBuilder.Build(sSNVTType)
            If sDirection = DIRECTION_INPUT Then
                oNV = New NetworkNV(sName, oType, bVisible, bMandatory, eDirection.Input, False)
            Else
                oNV = New NetworkNV(sName, oType, bVisible, bMandatory, eDirection.Output, False)
            End If

            oNV.ExportIndex = nExportIndex
            ' The location defaults to (0, 0) when the X_Position and Y_Position elements are
            ' absent.
            oNV.Location = New GraphicPoint(nXLocation, nYLocation)

            Return oNV
        End Function

        ''' <summary>
        ''' Builds an input NV straight from a type ID, named after the built type, with its
        ''' visibility and mandatory flags copied from Parent. For a StructType, it clears the new
        ''' NV's fields and recurses once per field type, attaching each child with this NV as its
        ''' parent.
        ''' </summary>
        Private Function pInnerBuildNVItem(ByVal sID As String, ByVal typeBuilder As TypeBuilderEx, ByVal Parent As NetworkNV) As NetworkNV
            Dim nIndex As Integer
            Dim oItem As Item
            Dim sName As String
            Dim oNV As NetworkNV
            Dim oType As JALBERIO.Common.Types.Type = typeBuilder.Build(sID)

            sName = oType.Name
            oNV = New NetworkNV(sName, oType, Parent.IsVisible, Parent.IsMandatory, eDirection.Input, False)

            Dim oFields As FieldItems
            Dim oStructType As StructType

            If TypeOf oType Is StructType Then
                oFields = CType(oNV.Fields, FieldItems)
                oStructType = CType(oType, StructType)
                oFields.Clear()
                For Each oField As IType In oStructType.Fields
                    oItem = pInnerBuildNVItem(oField.ID, typeBuilder, oNV)
                    oItem.Index = nIndex
                    oItem.Parent = CType(oNV, IStructItem)
                    oFields.Add(CType(oItem, IFieldItem))
                Next
            End If

            Return oNV
        End Function

        ''' <summary>
        ''' Each CP is built from its XML element. When STRUCT_ID is given, the type ID is looked up
        ''' by struct ID and element name through GetIDFromName, replacing any SNVTType text.
        ''' </summary>
        Private Function pBuildCPItem(ByVal cpNode As XmlNode, ByVal typeBuilder As TypeBuilderEx, Optional ByVal STRUCT_ID As String = "") As NetworkCP
            Dim sValue As String = Nothing
            Dim bMandatory As Boolean
            Dim bVisible As Boolean
            Dim sName As String
            Dim oCP As NetworkCP
            Dim oValue As IValue
            Dim oType As JALBERIO.Common.Types.Type
            Dim sSISD As String = Nothing
            Dim nExportIndex As Short
            Dim sSNVTType As String = Nothing
            oValue = Nothing
            Dim sStrValue As String = ""
            Dim nXLocation As Integer
            Dim nYLocation As Integer

            For Each node As XmlNode In cpNode.ChildNodes
                Select Case node.Name
                    Case XML_ELEM_VISIBLE
                        ' An empty Visible element means visible. A CP with no Visible element at
                        ' all keeps the default of False.
                        If node.FirstChild IsNot Nothing AndAlso node.FirstChild.Value IsNot Nothing Then
                            bVisible = CBool(node.FirstChild.Value)
                        Else
                            bVisible = True
                        End If
                    Case XML_ELEM_SNVT_TYPE
                        sSNVTType = node.FirstChild.Value
                    Case XML_ELEM_VALUE
                        If node.FirstChild IsNot Nothing AndAlso node.FirstChild.Value IsNot Nothing Then
                            ' The value text goes through FixDecimal before parsing. The fixed
                            ' text is also kept in sStrValue, which stays "" when there is no
                            ' Value element.
                            sValue = JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(node.FirstChild.Value)
                            sStrValue = sValue
                        End If
                    Case XML_ELEM_MANDATORY
                        bMandatory = CBool(node.FirstChild.Value)
                    Case XML_ELEM_SISD
                        If node.FirstChild IsNot Nothing Then
                            sSISD = node.FirstChild.Value
                        End If
                    Case XML_ELEM_CONN_INDEX
                        nExportIndex = CShort(node.FirstChild.Value)
                    Case XML_ELEM_X_POSITION
                        nXLocation = CInt(node.FirstChild.Value)
                    Case XML_ELEM_Y_POSITION
                        nYLocation = CInt(node.FirstChild.Value)
                End Select
            Next

            sName = cpNode.Name
            If STRUCT_ID <> "" Then
                sSNVTType = typeBuilder.GetIDFromName(STRUCT_ID, sName)
            End If
            oType = typeBuilder.Build(sSNVTType)

            ' If the value text cannot be converted, the type's Invalid value is used when the
            ' type has one; otherwise oValue stays Nothing for the constructor.
            Try
                oValue = oType.CreateValue(sValue)
            Catch ex As Exception
                If oType.HasInvalid Then
                    oValue = oType.Invalid
                End If
            End Try

            oCP = New NetworkCP(sName, oType, oValue, bVisible, bMandatory, False)
            oCP.ExportIndex = nExportIndex
            ' The value is converted a second time from sStrValue through AbstractType. This
            ' conversion sits outside the Try, so a conversion failure here propagates to the
            ' caller.
            oCP.Value = CType(CType(oCP.Type, AbstractType).CreateValue(sStrValue), Value)
            oCP.Location = New GraphicPoint(nXLocation, nYLocation)

            Return oCP
        End Function

#End Region

    End Class

End Namespace
