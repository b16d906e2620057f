Imports System.Xml
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Applications

    ''' <summary>
    ''' Builds the device profile of an application file from its main macro (AppObjects/O_Macro):
    ''' I_AppObject/InReferences holds the input NVs and the CPs, I_AppObject/OutReferences the
    ''' output NVs. Items are keyed by the device application key, as "D1\RIN\Setpoint".
    ''' </summary>
    Public Class ApdDeviceProfileBuilder
        Inherits DeviceProfileBuilder

#Region " Constants "
        Private Const XML_ELEM_TYPE As String = "Type"
        Private Const INPUT_TYPE_CP As String = "CP"
        Private Const XML_ELEM_SNVT_TYPE As String = "SNVT"
        Private Const XML_ELEM_EXPORT_INDEX As String = "ExportIndex"
#End Region

        Public Sub New(ByVal typeBuilder As TypeBuilderEx, ByVal devAppKey As String)
            MyBase.New(typeBuilder, devAppKey)
        End Sub

        ''' <summary>
        ''' One item per element child, in document order; the position index restarts for each of
        ''' InReferences and OutReferences.
        ''' </summary>
        Protected Overrides Sub BuildProfileItems(ByVal profile As DeviceProfile, ByVal el As XmlElement)
            Dim offset As Short
            Dim item As DeviceItem
            Dim isInput As Boolean = (el.Name = XML_ELEM_OBJ_INPS)

            For Each itemEl As XmlNode In el.ChildNodes
                If itemEl.NodeType = XmlNodeType.Element Then
                    item = pBuildItem(itemEl, isInput)
                    profile.AddItem(item)
                    item.PositionIndex = offset
                    offset += 1S
                End If
            Next
        End Sub

        ''' <summary>
        ''' An input whose Type is "CP" is a CP, with its Value; every other item is an NV.
        ''' </summary>
        Private Function pBuildItem(ByVal itemNode As XmlNode, ByVal isInput As Boolean) As DeviceItem
            Dim item As DeviceItem
            Dim itemType As JALBERIO.Common.Types.Type = Nothing
            Dim itemValue As Value = Nothing
            Dim sValue As String
            Dim isCP As Boolean
            Dim typeNd As XmlNode = itemNode.SelectSingleNode(XML_ELEM_TYPE)
            Dim snvtNd As XmlNode = itemNode.SelectSingleNode(XML_ELEM_SNVT_TYPE)
            Dim exportIndexNd As XmlNode = itemNode.SelectSingleNode(XML_ELEM_EXPORT_INDEX)

            isCP = isInput AndAlso typeNd IsNot Nothing AndAlso typeNd.FirstChild IsNot Nothing AndAlso typeNd.FirstChild.Value = INPUT_TYPE_CP

            If snvtNd IsNot Nothing Then
                itemType = moSNVTTypeBuilder.Build(snvtNd.FirstChild.Value)
            End If

            If isCP Then
                sValue = pGetStringValue(itemNode)
                If sValue IsNot Nothing AndAlso itemType IsNot Nothing Then itemValue = itemType.CreateValue(sValue)
                item = New DeviceCP(itemNode.Name, itemType, False, itemValue)
                item.Key = msDevAppKey & DEVICE_ITEM_INPUT & "\" & itemNode.Name
            ElseIf isInput Then
                item = New DeviceNV(itemNode.Name, eDirection.Input, itemType)
                item.Key = msDevAppKey & DEVICE_ITEM_INPUT & "\" & itemNode.Name
            Else
                item = New DeviceNV(itemNode.Name, eDirection.Output, itemType)
                item.Key = msDevAppKey & DEVICE_ITEM_OUTPUT & "\" & itemNode.Name
            End If

            If exportIndexNd IsNot Nothing Then
                item.ExportIndex = Short.Parse(exportIndexNd.FirstChild.Value)
            Else
                item.ExportIndex = -1S
            End If
            item.Offset = 0
            Return item
        End Function

    End Class

End Namespace
