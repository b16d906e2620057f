' Turns an XML device definition into a DeviceProfile by overriding BuildProfileItems from
' DeviceProfileBuilder. Each element child of the given element goes to pBuildItem. pBuildItem
' reads the optional Type, SNVT, Mandatory and Key sub-elements and builds either a DeviceNV or a
' DeviceCP. The data type, when present, comes from moSNVTTypeBuilder. A separate comparer orders
' DeviceCP items by Index.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System


Imports System.Xml
Imports System.Security

' Value Object Library
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

' X-Space specific libraries.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Profiles

Namespace JALBERIO.FX.Profiles
    Public Class SimDeviceProfileBuilder
        Inherits DeviceProfileBuilder

#Region " Class Constants "
        Private Const XML_ELEM_VAR_TYPE As String = "Type"
        Private Const XML_ELEM_SNVT As String = "SNVT"
        Private Const XML_ELEM_SNVT_TYPE As String = "SNVTType"
        Private Const XML_ELEM_VAR_VALUE As String = "Value"
        Private Const XML_ELEM_MANDATORY As String = "Mandatory"
        Private Const XML_ELEM_KEY As String = "Key"
        Private Const XML_ELEM_DEFAULT As String = "Default"
        Private Const INPUT_TYPE_NV As String = "NV"
        Private Const INPUT_TYPE_CP As String = "CP"
#End Region

#Region " Constructors "

        Public Sub New( _
                        ByVal typeBuilder As TypeBuilderEx _
                      )
            MyBase.New(typeBuilder)
        End Sub

        Public Sub New( _
                        ByVal typeBuilder As TypeBuilderEx, _
                        ByVal devAppKey As String _
                      )
            MyBase.New(typeBuilder)

            ' Besides the base setup, this overload keeps the application key in msDevAppKey.
            Me.msDevAppKey = devAppKey
        End Sub

#End Region


#Region " Parsing Methods "

        Protected Overrides Sub BuildProfileItems(ByVal profile As DeviceProfile, ByVal el As System.Xml.XmlElement)

            Dim item As DeviceItem
            For Each node As System.Xml.XmlNode In el.ChildNodes
                ' Text, comment and whitespace children are skipped, so only real item elements
                ' become profile items; both branches below add the item in the same way.
                If (node.NodeType = XmlNodeType.Element) Then
                    item = pBuildItem(node)
                    If (TypeOf item Is DeviceNV) Then
                        profile.AddItem(item)
                    Else
                        profile.AddItem(item)
                    End If
                End If
            Next node

        End Sub


        Private Function pBuildItem(ByVal itemNode As System.Xml.XmlNode) As DeviceItem

            Dim dataType As JALBERIO.Common.Types.Type = Nothing
            Dim hasFixedType As Boolean
            Dim itemType As eVarType
            Dim direction As eDirection
            Dim isMandatory As Boolean
            Dim typeStr As String = Nothing
            Dim typeNode As System.Xml.XmlNode
            Dim mandatoryNode As System.Xml.XmlNode
            Dim key As String = Nothing
            Dim keyNode As System.Xml.XmlNode

            Dim value As Value = Nothing
            Dim currentValStr As String = ""

            Dim item As DeviceItem = Nothing

            Dim itemName As String = itemNode.Name

            ' A missing Type element gives an output NV. The text "NV" gives an input NV, and "CP"
            ' gives a CP with direction left at its default. Any other text leaves itemType and
            ' direction at their zero defaults.
            typeNode = itemNode.SelectSingleNode(XML_ELEM_VAR_TYPE)
            If typeNode Is Nothing Then
                ' if the Type of the device item is not specified in the 
                ' xml definition file , Then consider it as a 'Network Variable'
                itemType = eVarType.NV
                direction = eDirection.OutPut
            Else
                ' An empty Type element has no child, so typeStr stays Nothing and matches neither
                ' constant.
                If typeNode.FirstChild IsNot Nothing Then typeStr = typeNode.FirstChild.Value
                If typeStr = INPUT_TYPE_NV Then
                    itemType = eVarType.NV
                    direction = eDirection.InPut
                ElseIf typeStr = INPUT_TYPE_CP Then
                    itemType = eVarType.CP
                End If
            End If

            hasFixedType = False

            Dim snvtNode As System.Xml.XmlNode = itemNode.SelectSingleNode(XML_ELEM_SNVT)
            If Not (snvtNode Is Nothing) Then
                ' The SNVT element must contain text, because its first child is read without a
                ' check.
                Dim snvtTypeStr As String = snvtNode.FirstChild.Value
                dataType = moSNVTTypeBuilder.Build(snvtTypeStr)
                ' Marks that the data type came from the definition, not from later assignment.
                hasFixedType = True
            End If

            mandatoryNode = itemNode.SelectSingleNode(XML_ELEM_MANDATORY)
            If Not (mandatoryNode Is Nothing) Then
                ' CBool accepts "True"/"False" or numeric text such as "0" or "1", where nonzero
                ' means True; other text throws InvalidCastException.
                isMandatory = CBool(mandatoryNode.FirstChild.Value)
            Else
                isMandatory = False
            End If

            keyNode = itemNode.SelectSingleNode(XML_ELEM_KEY)
            If Not (keyNode Is Nothing) Then
                key = keyNode.FirstChild.Value
            End If

            Select Case itemType
                Case eVarType.NV
                    item = New DeviceNV(itemName, direction, dataType, isMandatory)

                    ' Only a typed NV can be reset, because the invalid value depends on the data
                    ' type; the cast requires DeviceNV to derive from StructItem.
                    If Not (dataType Is Nothing) Then
                        ' Reset to the invalid value...so the application can set it out.
                        DirectCast(item, StructItem).ResetToInvalid()
                    End If

                Case eVarType.CP
                    currentValStr = pGetStringValue(itemNode)
                    ' When pGetStringValue yields Nothing, value stays Nothing and the CP is
                    ' created without an initial value.
                    If Not (currentValStr Is Nothing) Then
                        Try
                            ' If the text cannot be parsed for this type, the type's default value
                            ' is used instead of failing the whole profile.
                            value = DirectCast(dataType.CreateValue(currentValStr), Value)
                        Catch
                            ' create a default instead
                            value = DirectCast(dataType.GetDefault(), Value)
                        End Try
                    End If
                    item = New DeviceCP(itemName, dataType, isMandatory, value)
            End Select

            ' Applied to every item: the fixed-type flag, the key (Nothing when there is no Key
            ' element) and an offset of zero.
            item.HasFixedType = hasFixedType
            DirectCast(item, StructItem).Key = key
            DirectCast(item, StructItem).Offset = CShort(0)

            Return item
        End Function
#End Region

    End Class

#Region " Alternate Sorting Class "
    ' Simple comparer class to compare the values. Recommend NOT putting
    ' these classes inside the Profile classes due to the Shared semantics 
    ' it would require. Create a very simple class to compare.
    Friend Class SimpleComparer
        Implements System.Collections.IComparer

        ''' <summary>
        ''' Sorts DeviceCP items by ascending Index, with Nothing placed before any item. For
        ''' example, Index 3 against Index 5 returns -1. Arguments that are not DeviceCP make
        ''' DirectCast throw InvalidCastException.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

            If ((x Is Nothing) And (y Is Nothing)) Then Return 0
            If (x Is Nothing) Then Return -1
            If (y Is Nothing) Then Return 1

            Dim xCP As DeviceCP = DirectCast(x, DeviceCP)
            Dim yCP As DeviceCP = DirectCast(y, DeviceCP)

            If (xCP.Index = yCP.Index) Then
                Return 0
            ElseIf (xCP.Index > yCP.Index) Then
                Return 1
            End If

            Return -1

        End Function
    End Class
#End Region

End Namespace
