' Turns an XML network profile into an FXNetworkProfile. InnerBuild reads the scalar header
' elements of the root, then takes the first NVs and CPs sections and hands each child to
' pBuildNVItem or pBuildCPItem. Those methods resolve a type ID through the type builder and
' create one item per child. CP items get an initial value parsed by the type's kind, and
' structured CPs then have their fields filled through pLoadValues. After both lists are filled,
' pSetValuesForCP walks the CPs once more; Build(String) loads a file and records msName before
' taking the same InnerBuild path.
Imports System.Xml
Namespace JALBERIO.FX.Profiles

Public Class FXAPDNetworkProfileBuilder
    Inherits NetworkProfileBuilder

    Private Const XML_ELEM_NAME As String = "Name"
    Private Const XML_ELEM_DESCRIPTION As String = "Description"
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
    Private Const XML_ELEM_CONN_INDEX As String = "ConnectionIndex"

    Private Const XML_ELEM_LON_PRIORITY As String = "Priority"


    Private Const INV_DESC_TABLE_HIGH_BYTE As Byte = &H8E

    Private Const INV_SELF_DOC_FIRST_BYTE As Byte = &H20
    Private Const INV_NV_NAME As String = "Unused"
    Private Const INV_SNVT_TYPE As Integer = 0
    Private Const BYTE_LENGHT As Integer = 8

    Private Const NULL_BYTE As Byte = &H0
    Private Const DIRECTION_INPUT As String = "Input"
    Private Const DIRECTION_OUTPUT As String = "Output"
    ''' <summary>
    ''' Set only by Build(String); Build(XmlElement) leaves whatever an earlier file load stored.
    ''' </summary>
    Private msName As String

    Public Sub New(ByVal typeBuilder As JALBERIO.Common.Types.ITypeBuilder)
        MyBase.New(typeBuilder)
    End Sub

    Public Overloads Function Build(ByVal profEl As XmlElement) As FXNetworkProfile
        Return Me.InnerBuild(profEl)
    End Function

    Public Overloads Function Build(ByVal filename As String) As FXNetworkProfile
        Dim xDoc As New XmlDocument()

        msName = pGetProfName(filename)
        xDoc.Load(filename)
        Return Me.InnerBuild(xDoc.DocumentElement)
    End Function

    ''' <summary>
    ''' Only direct children of the root are matched by name: unknown children are ignored, and a
    ''' repeated element overwrites the earlier one. Each matched element must have a text child,
    ''' because an empty element leaves FirstChild Nothing and the read throws. Strings that are not
    ''' found stay Nothing and are passed to the constructor as such.
    ''' </summary>
    Protected Overrides Function InnerBuild(ByVal profEl As System.Xml.XmlElement) As Common.Interfaces.Profile
        If profEl Is Nothing Then Return Nothing
        Dim fileTypeIIVersion As String
        'Profile
        Dim name As String
        Dim desc As String
        Dim progID As String
        Dim SDSDtring As String
        Dim userCPFileName As String
        Dim sndHrBt As Integer
        Dim rcvHrBt As Integer
        For Each elem As XmlNode In profEl.ChildNodes
            Select Case elem.Name
                Case XML_ELEM_NAME
                    name = elem.FirstChild.Value
                Case XML_ELEM_DESCRIPTION
                    desc = elem.FirstChild.Value
                Case XML_ELEM_PROGRAM_ID
                    progID = elem.FirstChild.Value
                Case XML_ELEM_SD_STRING
                    SDSDtring = elem.FirstChild.Value
                Case XML_ELEM_USER_CP_FILE
                    userCPFileName = elem.FirstChild.Value
                Case XML_ELEM_FILE_TYPE_II_VERSION
                    fileTypeIIVersion = elem.FirstChild.Value
                Case XML_ELEM_SNDHRTBT
                    ' Text is converted to Integer implicitly: "30" gives 30, while non-numeric
                    ' text throws InvalidCastException.
                    sndHrBt = elem.FirstChild.Value
                Case XML_ELEM_RCVHRTBT
                    rcvHrBt = elem.FirstChild.Value
            End Select
        Next
        Dim nProfile As FXNetworkProfile = New FXNetworkProfile(name, desc, progID, SDSDtring, userCPFileName, fileTypeIIVersion)
        Dim netVarsRootNode As XmlNode
        ' The leading // makes the XPath search the whole owning document from its root, not just
        ' profEl, and only the first NVs element found is used.
        netVarsRootNode = profEl.SelectSingleNode(String.Format("{0}{1}", "//", XML_ELEM_NVs))
        If Not netVarsRootNode Is Nothing Then
            Me.pBuildNVs(netVarsRootNode, Me.moSNVTTypeBuilder, nProfile)
        End If
        Dim cpVarsRootNode As XmlNode
        cpVarsRootNode = profEl.SelectSingleNode(String.Format("{0}{1}", "//", XML_ELEM_CPs))
        If Not cpVarsRootNode Is Nothing Then
            Me.pBuildCPs(cpVarsRootNode, Me.moSNVTTypeBuilder, nProfile)
        End If
        ' Runs after both lists are built, so it visits every CP added by pBuildCPs.
        Me.pSetValuesForCP(nProfile)
        Return nProfile
    End Function

    ''' <summary>
    ''' Calls ResetToDefault on each CP whose type resolved; CPs with a Nothing type are left as
    ''' built.
    ''' </summary>
    Private Sub pSetValuesForCP(ByVal profile As FXNetworkProfile)
        If profile Is Nothing Then Exit Sub
        Dim cps As FXNetworkCPs = profile.CPs
        For Each cp As FXNetworkCP In cps
            Dim type As JALBERIO.Common.Types.IType = cp.Type
            If Not type Is Nothing Then
                cp.ResetToDefault()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each child node is turned into one NV and appended in document order.
    ''' </summary>
    Private Sub pBuildNVs(ByVal nvsNode As XmlNode, ByVal typeBuilder As JALBERIO.Common.Types.ITypeBuilder, ByVal netProfile As FXNetworkProfile)
        For Each nvNode As XmlNode In nvsNode.ChildNodes
            Dim NV As FXNetworkNV = Me.pBuildNVItem(nvNode, typeBuilder)
            netProfile.NVs.Add(NV)
        Next
    End Sub

    Private Sub pBuildCPs(ByVal cpsNode As XmlNode, ByVal typeBuilder As JALBERIO.Common.Types.ITypeBuilder, ByVal netProfile As FXNetworkProfile)
        For Each cpNode As XmlNode In cpsNode.ChildNodes
            Dim cp As FXNetworkCP = Me.pBuildCPItem(cpNode, typeBuilder)
            netProfile.CPs.Add(cp)
        Next
    End Sub

    ''' <summary>
    ''' The element name itself becomes the NV name. SISD is the only child read defensively, so an
    ''' empty SISD keeps selfDoc as an empty string, while the other children throw when empty.
    ''' </summary>
    Private Function pBuildNVItem(ByVal nvNode As XmlNode, ByVal typeBuilder As JALBERIO.Common.Types.ITypeBuilder) As FXNetworkNV
        Dim descrName As String
        Dim lonPriority As Boolean
        Dim mandatory As Boolean
        Dim isVisible As Boolean
        Dim exportIdx As Short
        Dim selfDoc As String = ""
        Dim sID As String = ""
        Dim name As String = nvNode.Name
        For Each nvChildNode As Xml.XmlNode In nvNode.ChildNodes()
            Select Case nvChildNode.Name
                Case XML_ELEM_DIRECTION
                    descrName = nvChildNode.FirstChild.Value
                Case XML_ELEM_VISIBLE
                    ' Boolean text is converted implicitly: "True" or "false" in any case, or
                    ' numeric text such as "1" (True) or "0" (False).
                    isVisible = nvChildNode.FirstChild.Value
                Case XML_ELEM_MANDATORY
                    mandatory = nvChildNode.FirstChild.Value
                Case XML_ELEM_SNVT_TYPE
                    sID = nvChildNode.FirstChild.Value
                Case XML_ELEM_LON_PRIORITY
                    lonPriority = nvChildNode.FirstChild.Value
                Case XML_ELEM_SISD
                    If Not nvChildNode.FirstChild Is Nothing Then
                        selfDoc = nvChildNode.FirstChild.Value
                    End If
                Case XML_ELEM_CONN_INDEX
                    ' Implicit conversion to Short; text outside -32768..32767 throws
                    ' OverflowException.
                    exportIdx = nvChildNode.FirstChild.Value
            End Select
        Next
        Dim type As JALBERIO.Common.Types.Type
        type = typeBuilder.Build(sID)
        Dim NV As FXNetworkNV
        ' The match is case-sensitive: only exactly "Input" makes an input, while "input", any
        ' other text or a missing Direction element yields Output.
        If descrName = DIRECTION_INPUT Then
            NV = New FXNetworkNV(name, type, isVisible, mandatory, selfDoc, eDirection.Input)
        Else
            NV = New FXNetworkNV(name, type, isVisible, mandatory, selfDoc, eDirection.Output)
        End If
        NV.ExportIndex = exportIdx

        Return NV
    End Function

    ''' <summary>
    ''' Builds an NV named after its resolved type, copying visibility, mandatory flag and
    ''' self-documentation from Parent, which must not be Nothing, and always using Input direction.
    ''' For a StructType it clears the field list and recursively builds one child per field type
    ''' ID, each linked back to this NV as parent, so the result mirrors the type's nesting.
    ''' </summary>
    Private Function pInnerBuildNVItem(ByVal sID As String, _
                                       ByVal typeBuilder As JALBERIO.Common.Types.ITypeBuilder, _
                                       ByVal Parent As FXNetworkNV) As FXNetworkNV
        Dim index As Integer
        Dim fieldItem As Common.Items.Item

        Dim type As JALBERIO.Common.Types.Type
        type = typeBuilder.Build(sID)
        Dim name As String = type.Name
        Dim NV As FXNetworkNV
        NV = New FXNetworkNV(name, type, Parent.IsVisible, Parent.IsMandatory, Parent.SelfDoc, eDirection.Input)
        If TypeOf type Is Common.Types.StructType Then
            Dim fields As Common.Items.FieldItems = NV.Fields
            Dim structType As Common.Types.StructType = type
            fields.Clear()
            For Each fType As Common.Types.IType In structType.Fields
                fieldItem = Me.pInnerBuildNVItem(fType.ID, typeBuilder, NV)
                fieldItem.setIndex(index)
                fieldItem.setParent(NV)
                fields.Add(fieldItem)
            Next
        End If
        Return NV
    End Function

    ''' <summary>
    ''' Reads one CP element much like pBuildNVItem, but a missing or empty Visible child defaults
    ''' to True. The Value text is parsed into an initial value before pLoadValues fills any fields.
    ''' </summary>
    Private Function pBuildCPItem(ByVal cpNode As XmlNode, ByVal typeBuilder As JALBERIO.Common.Types.ITypeBuilder, Optional ByVal STRUCT_ID As String = "") As FXNetworkCP
        Dim Value As String
        Dim mandatory As Boolean
        Dim isVisible As Boolean
        Dim SISD As String
        Dim ExpIdx As Short
        Dim name As String = cpNode.Name
        Dim sSnvtType As String
        For Each cpChildNode As Xml.XmlNode In cpNode.ChildNodes()
            Select Case cpChildNode.Name
                Case XML_ELEM_VISIBLE
                    If Not cpChildNode.FirstChild Is Nothing AndAlso Not cpChildNode.FirstChild.Value Is Nothing Then
                        isVisible = cpChildNode.FirstChild.Value
                    Else : isVisible = True
                    End If

                Case XML_ELEM_SNVT_TYPE
                    sSnvtType = cpChildNode.FirstChild.Value
                Case XML_ELEM_VALUE
                    If Not cpChildNode.FirstChild Is Nothing AndAlso Not cpChildNode.FirstChild.Value Is Nothing Then
                        Value = JALBERIO.Common.Items.Converter.FixDecimal(cpChildNode.FirstChild.Value)
                    End If
                Case XML_ELEM_MANDATORY
                    mandatory = cpChildNode.FirstChild.Value
                Case XML_ELEM_SISD
                    If Not cpChildNode.FirstChild Is Nothing Then
                        SISD = cpChildNode.FirstChild.Value
                    End If
                Case XML_ELEM_CONN_INDEX
                    ExpIdx = cpChildNode.FirstChild.Value
            End Select
        Next

        Dim type As JALBERIO.Common.Types.Type
        ' When STRUCT_ID is given, the SNVTType child is ignored and the ID is looked up from the
        ' struct ID and element name. This needs typeBuilder to be an SNVTTypeBuilder; otherwise
        ' DirectCast throws InvalidCastException.
        If STRUCT_ID <> "" Then
            sSnvtType = DirectCast(typeBuilder, Common.Types.SNVTTypeBuilder).GetIDFromName(STRUCT_ID, name)
        End If
        type = typeBuilder.Build(sSnvtType)
        Dim value1 As Common.Types.IValue

        ' Parsing follows the type's kind: for an EnumType "3" gives CreateValue(3), and for a
        ' NumericType "12" gives CreateValue(12.0). Any parse failure, including a missing Value,
        ' falls to the Catch, which uses the type's invalid value if it has one. Otherwise value1
        ' stays Nothing, as it also does for any other type kind.
        Try
            If TypeOf type Is Common.Types.EnumType Then
                value1 = type.CreateValue(CType(Integer.Parse(Value), Integer))
            ElseIf TypeOf type Is Common.Types.NumericType Then
                value1 = type.CreateValue(CType(Double.Parse(Value), Double))
            ElseIf TypeOf type Is Common.Types.TextType Then
                value1 = type.CreateValue(CType(Value, String))
            End If
        Catch
            If type.HasInvalid Then
                value1 = type.Invalid
            End If
        End Try

        Dim CP As FXNetworkCP = New FXNetworkCP(name, type, value1, isVisible, mandatory, SISD)
        CP.ExportIndex = ExpIdx
        ' Runs after construction so that the CP's Fields exist and can receive values from nested
        ' elements.
        Me.pLoadValues(cpNode, CP)
        Return CP
    End Function

    ''' <summary>
    ''' For an item with fields, each child whose own first child has children is treated as a
    ''' nested field, matched by name and recursed into until a leaf reads its Value child. Example:
    ''' in &lt;X&gt;&lt;a&gt;&lt;Value&gt;5&lt;/Value&gt;&lt;/a&gt;&lt;/X&gt;, child a qualifies, so
    ''' field a gets CreateValue("5"). A plain &lt;Value&gt;5&lt;/Value&gt; at X's level is skipped
    ''' because its first child is a text node without children.
    ''' </summary>
    Private Sub pLoadValues(ByVal itemNode As XmlNode, ByRef netItem As FXNetworkItem)
        If Not netItem.Fields Is Nothing AndAlso netItem.Fields.Count > 0 Then
            Dim i As Integer = 0
            For i = 0 To itemNode.ChildNodes.Count - 1
                If Not itemNode.ChildNodes(i).ChildNodes.Count <= 0 AndAlso itemNode.ChildNodes(i).ChildNodes(0).HasChildNodes Then
                    Dim validNode As XmlNode = itemNode.ChildNodes(i)
                    Dim fieldCP As FXNetworkItem = DirectCast(netItem.GetItemByName(validNode.Name), FXNetworkItem)
                    If Not fieldCP Is Nothing Then Me.pLoadValues(validNode, fieldCP)
                End If
            Next
        Else
            Dim valueTextNode As XmlNode = itemNode.SelectSingleNode(XML_ELEM_VALUE)
            If Not valueTextNode Is Nothing AndAlso Not valueTextNode.FirstChild Is Nothing Then
                Dim value As String = valueTextNode.FirstChild.Value
                If TypeOf netItem.Type Is Common.Types.EnumType Then
                    ' Enum values are built from integers, so their text is parsed first; other
                    ' types receive the raw string.
                    netItem.Value = netItem.Type.CreateValue(CType(Integer.Parse(value), Integer))
                Else
                    netItem.Value = netItem.Type.CreateValue(value)
                End If
            End If
        End If
    End Sub


End Class
End Namespace
