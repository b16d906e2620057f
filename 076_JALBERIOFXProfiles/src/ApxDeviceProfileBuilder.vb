' Builds device profile items from an XML element. BuildProfileItems turns each element child into
' a DeviceNV or DeviceCP through pBuildItem, adds it to the profile and numbers it by position.
' pBuildItem takes the kind and direction from a Type child and the data type from an SNVT child,
' and reads an optional export index, key and default value from further children.
Imports JALBERIO.Common.Exceptions
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports System.Xml


Namespace JALBERIO.FX.Profiles

	''' <summary>ApxDeviceProfileBuilder</summary>
	Public Class ApxDeviceProfileBuilder
		Inherits DeviceProfileBuilder

#Region "---   Constants   ------------"

		Private Const XML_ELEM_TYPE As String = "Type"
		
		Private Const INPUT_TYPE_CP As String = "CP"
		
		Private Const XML_ELEM_SNVT_TYPE As String = "SNVT"		
		Private Const XML_ELEM_EXPORT_INDEX As String = "ExportIndex"		
		Private Const XML_ELEM_KEY As String = "Key"		
		Private Const XML_ELEM_DEFAULT As String = "Default"		
		Private Const XML_ATTR_IS_DISPLAYABLE As String = "IsDisplayable"		
#End Region
#Region "---   Internal Fields   ------"


#End Region
#Region "---   Constructors   ---------"

		'''<summary>Builds a new instance of APX file reader.</summary>
		Public Sub New(ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
			MyBase.New(typeBuilder)
		End Sub

#End Region
#Region "---   Protected Methods   ----"
		
		''' <summary>Implements the device profile items build process.</summary>
		Protected Overrides Sub BuildProfileItems(ByVal profile As DeviceProfile, ByVal el As XmlElement)

			' offset starts at zero and counts only element children, so comments and text nodes
			' do not shift PositionIndex; the third element gets 2.
			Dim offset As short
			Dim item as DeviceItem

			For Each itemEl As XmlNode In el.ChildNodes
				If itemEl.NodeType = XmlNodeType.Element Then
					item = pBuildItem(itemEl)
					If TypeOf(item) Is DeviceNV Then
						profile.AddItem(item)
					Else 
						profile.AddItem(item)
					End If
					item.PositionIndex = offset		
					offset+=1
				End If				
			Next

		End Sub

		'''<summary>Builds a device item from the XML element.</summary>
		Private Function pBuildItem ( ByVal itemNode As XmlNode) As DeviceItem
			Dim isDisplayable As Boolean

			Dim item as DeviceItem = Nothing
			Dim exportIndexNd as XmlNode, keyNd as XmlNode, typeItem As XmlNode, snvtNd As XmlNode
			Dim sValue As String = ""
		    Dim vartype As eVarType = 0, direction As eDirection = eDirection.Output, exportIndex As short = -1, itemType As JALBERIO.Common.Types.Type = Nothing, itemValue As Value = Nothing
			
		 	' Only the attribute's presence counts, so IsDisplayable with any value, even false,
		 	' makes a CP visible.
		 	If (itemNode.Attributes(XML_ATTR_IS_DISPLAYABLE) IsNot Nothing) Then isDisplayable = True
		 
		    typeItem = itemNode.SelectSingleNode(XML_ELEM_TYPE)
		 	
			' A Type child makes the item an input; the text CP also turns it into a CP, and any
			' other text leaves vartype at its default.
			If (Not typeItem Is Nothing) Then
				direction = eDirection.Input
				If typeItem.FirstChild IsNot Nothing AndAlso typeItem.FirstChild.Value = INPUT_TYPE_CP Then vartype = eVarType.CP
			End If
				
		    snvtNd = itemNode.SelectSingleNode(XML_ELEM_SNVT_TYPE)

			If Not snvtNd Is Nothing Then
				itemType = moSNVTTypeBuilder.Build(snvtNd.FirstChild.Value)

				If (vartype = eVarType.CP) Then
					' A default value is parsed only for CPs that have an SNVT type; a Nothing
					' string leaves the value Nothing.
					sValue = pGetStringValue(itemNode)
	     			If (sValue IsNot Nothing) Then itemValue = itemType.CreateValue(sValue)
				End If
				
			End If
			
		    Select Case vartype
				Case eVarType.NV		
					' direction is used only here, and without a Type child an NV defaults to
					' output.
					item = New DeviceNV(itemNode.Name, direction, itemType)
				Case eVarType.CP
		     		item = New DeviceCP(itemNode.Name, itemType, False, itemValue)
					CType(item, DeviceCP).IsUIVisible = isDisplayable
			End Select
			
			With item
				exportIndexNd = itemNode.SelectSingleNode(XML_ELEM_EXPORT_INDEX)				
				' Without an ExportIndex child the index stays -1; the element text is converted
				' implicitly to Short.
				If Not exportIndexNd Is Nothing Then exportIndex = exportIndexNd.FirstChild.Value
	     		.ExportIndex = exportIndex
		     	keyNd = itemNode.SelectSingleNode(XML_ELEM_KEY)		     					
	     		If Not keyNd Is Nothing Then .key = keyNd.FirstChild.Value
				.Offset = 0
			End With
		    Return item
		End Function
		

#End Region
	
	End Class


End Namespace
