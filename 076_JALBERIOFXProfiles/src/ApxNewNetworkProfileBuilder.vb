' Reads a network profile from XML in the same point shape as ApdNewNetworkProfileBuilder, but
' takes each item's key from an ItemKey attribute instead of generating one. Build loads the file,
' finds the ApplicationProfile element and passes its ApPoint children to InnerBuild. InnerBuild
' creates a NetworkNV, or a NetworkCP with a value parsed by its type when a Permanent attribute
' exists. Schedule types then get fixed enum states, and other items follow an optional
' ExtendedInfo/TypeOverride element through pSetOverrideType and pSetStructOverrideType. Location
' and ExportIndex are not read here.
Imports System.Xml
Imports System.Xml.XPath
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Exceptions


Namespace JALBERIO.FX.Profiles

	'''<summary>ApxNetworkProfileBuilder</summary>
	Public Class ApxNewNetworkProfileBuilder
		Inherits NetworkProfileBuilder

#Region "---   Constants   ------------"

		Public Const XML_APP_PROFILE As String = "//Configuration/ApplicationProfile"
		Public Const XML_POINTS As String = "ApPoint"

		Private Const DIRECTION_INPUT As String = "Input"
		Private Const DIRECTION_OUTPUT As String = "Output"

#End Region
#Region "---   Internal Fields   ------"

		Private msName As String

#End Region
#Region "---   Constructors   ---------"

		'''<summary>Builds a new instance of APX file reader.</summary>
		Public Sub New(ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
			MyBase.New(typeBuilder)
		End Sub

#End Region
#Region "---   Public Methods   -------"

		''' <summary>Builds a network profile from XML document.</summary>
		Public Overrides Function Build(ByVal filename As String) As NetworkProfile
			Dim doc As New XmlDocument
			' Clearing the resolver stops the load from fetching external DTDs or entities.
			doc.XmlResolver = Nothing
			doc.Load(filename)
			
			' A file without this element yields Nothing, and the element overload then fails on
			' CreateNavigator.
			Dim profEl As XmlElement = DirectCast(doc.SelectSingleNode(XML_APP_PROFILE), XmlElement)
			
			Return Build(profEl)
			
		End Function
		
		''' <summary>Builds a network profile from XML element.</summary>
		Public Overrides Function Build(ByVal profEl As XmlElement) As NetworkProfile
			Dim nav As XPathNavigator
			Dim it As XPathNodeIterator
			Dim netProfile As NetworkProfile
			
			nav = profEl.CreateNavigator()
			' Selects the ApPoint elements directly under the profile element, in document order.
			it = nav.Select(XML_POINTS)
			
			msName = ""
			netProfile = DirectCast(InnerBuild(it), NetworkProfile)
			
			Return netProfile
		End Function

#End Region
#Region "---   Non-Public Methods   ---"

		''' <summary>Uses the XPath iterator to parse the profile object.</summary>
		Protected Overloads Function InnerBuild(ByVal it As XPathNodeIterator) As Object
			Dim permanentCpN As Integer, nvN As Integer
			Dim item As INetworkItem
			Dim netProfile As NetworkProfile = New NetworkProfile     
	   	Do While it.MoveNext()
				Dim sValue As String=""
				Dim pointKey As String, pointName As String, direction As String, typeName As String, itemKey As String
			
				Dim currentNav As XPathNavigator = it.Current
     			' Key, Name, Direction, Type and ItemKey are all required; a missing one makes
     			' SelectSingleNode return Nothing and the Value access throw.
     			pointKey = currentNav.SelectSingleNode("@Key").Value
     			pointName = currentNav.SelectSingleNode("@Name").Value
     			direction = currentNav.SelectSingleNode("@Direction").Value
     			typeName = currentNav.SelectSingleNode("@Type").Value
     			itemKey = currentNav.SelectSingleNode("@ItemKey").Value
     			' Only the presence of Permanent decides between CP and NV.
     			Dim checker As XPathNavigator = currentNav.SelectSingleNode("@Permanent")
     						
     		    ' Create the type.
     			Dim itemType as JALBERIO.Common.Types.Type  = moSNVTTypeBuilder.Build(typeName)
     		    Dim specialType As eSpecialType
		    	Dim enumStates as States
		    	Dim itemTypeStr as String
			    		     		
     			If (checker Is Nothing)	Then
     				' Any direction other than exactly In yields an output NV.
     				If (direction="In") Then
						item = New NetworkNV(pointName, itemType, eDirection.Input)
					Else
	     				item = new NetworkNV(pointName, itemType, eDirection.Output)
	    	 		End If
	    	 		nvN+=1
					' The key is taken directly from ItemKey, so two points with the same ItemKey
					' get the same key.
					item.Key=itemKey
					netProfile.AddItem(item)
     			Else
		     		checker = it.Current.SelectSingleNode("@Value")
	     			' A permanent point without a Value stops the whole build with a
	     			' FileFormatException.
	     			If (checker Is Nothing) Then Throw New FileFormatException("Invalid file format.")
	     			item = new NetworkCP(pointName, itemType)
     				sValue = checker.Value
		     		item.Value = item.Type.CreateValue(sValue)
			     	permanentCpN+=1
		     		item.Key=itemKey
			     	netProfile.AddItem(CType(item, NetworkCP))
		     	End If 
		     	
			     	
			     ' PointKey is set through NetworkItem because item is declared as the
			     ' INetworkItem interface.
			     CType(item, NetworkItem).PointKey = pointKey
			     specialType = SNVTTypeBuilder.GetSpecialType(item.Type)
			     
     			' Schedule types always get the fixed enum overrides, and any TypeOverride in the
     			' file is ignored for them.
     			if specialType = eSpecialType.Schedule Then
    				pSetDefaultOverrideForSchedulers(item)
    			Else
     				Dim typeOverrideNav As XPathNavigator = it.Current.SelectSingleNode("ExtendedInfo/TypeOverride")
			    	itemTypeStr=""
			    	enumStates = Nothing
			    	If Not typeOverrideNav Is Nothing Then
			    	    itemTypeStr = typeOverrideNav.GetAttribute("Type","")
			    	    pSetOverrideType(item, itemTypeStr, typeOverrideNav)
			    	End If	
			    End If    	
			 Loop
     	
     	Return netProfile
     	
		End Function
		
		''' <summary>For schedules create its corresponding states.</summary>
		Private Sub pSetDefaultOverrideForSchedulers (ByVal netItem As INetworkItem)
			
		   	' Requires each top-level field to have its own Fields; only the second-level fields
		   	' are matched by numeric type ID.
		   	For Each fieldItem As INetworkItem In netItem.Fields
			   	For Each item As INetworkItem In fieldItem.Fields
			   		' Override the schedule type.
					Select Case CType(item,IItem).Type.NumericID
						Case 109
							' Occupancy mode type
							Dim stateList As States = new States(3)
							stateList.add(New State("Occupied",0))
							stateList.add(New State("Bypass", 2))
							stateList.add(New State("Standby", 3))
							CType(item, IOverridableItem).TypeOverride = moSNVTTypeBuilder.BuildEnumType(stateList)
						Case 10149
							' Sync enabled
							Dim stateList As States = new States(1)
							stateList.add(New State("On",1))
							CType(item, IOverridableItem).TypeOverride = moSNVTTypeBuilder.BuildEnumType(stateList)
						Case 10157
							' Exception day type.
							Dim stateList As States = new States(2)
							stateList.add(New State("Holiday",1))
							stateList.add(New State("Alternate", 2))
							CType(item, IOverridableItem).TypeOverride = moSNVTTypeBuilder.BuildEnumType(stateList)
					End Select
				Next
			Next
		End Sub

		''' <summary>Applies the override type read from the XML to the item.</summary>
		Private Sub pSetOverrideType (ByVal netItem As INetworkItem, ByVal sOverrideType As String, ByVal xParentNavigator As XPathNavigator)
            ' Enum rebuilds the states from States/State, and Struct walks the Fields child. Any
            ' other string is passed to the type builder as a type name.
            Select Case sOverrideType 
            	Case "Enum"
            		Dim fieldsIterator as XPathNodeIterator
            		fieldsIterator = xParentNavigator.Select("States/State")
            		Dim enumStates as States = New States()
            		While (fieldsIterator.MoveNext)
            			Dim sName As string = fieldsIterator.Current.GetAttribute("Name","")
            			Dim sValue as string = fieldsIterator.Current.GetAttribute("Value","")
            			' A missing or non-integer Value attribute makes Int32.Parse throw.
            			Dim newState as New State(sName, Int32.Parse(sValue))
            			enumStates.add(newState)
            		End While
            		CType(netItem,IOverridableItem).TypeOverride = moSNVTTypeBuilder.BuildEnumType(enumStates)
            	Case "Struct"
            		pSetStructOverrideType(netItem.Fields, xParentNavigator.SelectSingleNode("Fields"), "")   
            	Case Else
		   			CType(netItem, IOverridableItem).TypeOverride = moSNVTTypeBuilder.Build(sOverrideType)
            End Select

		End Sub
	
		''' <summary>
		''' Matches leaf fields to Field elements by immediate-parent prefix: leaf b in struct a is
		''' looked up as a.b, and leaf c in a nested struct b as b.c. Leaves without a match keep
		''' their type.
		''' </summary>
		Private Sub pSetStructOverrideType(ByVal fields As IFieldItems, ByVal xParentNavigator As XPathNavigator, ByVal parentName As String)

 		Dim sName As String
 		Dim xFieldParent As XPathNavigator
 		
	 		For Each item As INetworkItem In fields
	   			If (item.Fields Is Nothing)
	   				sName = parentName & item.Name
	   				xFieldParent = xParentNavigator.SelectSingleNode("Field[@Name='" & sName & "']")
					If Not xFieldParent Is Nothing
						pSetOverrideType(item , xFieldParent.GetAttribute("Type","") ,xFieldParent )
	   				End If
				Else
					' Only the current struct field's name becomes the prefix, not the accumulated
					' path.
					pSetStructOverrideType(item.Fields, xParentNavigator, item.Name & ".")
				End If
			Next	
		End Sub


#End Region

	End Class

End Namespace
