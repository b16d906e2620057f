' Reads and writes network profiles stored as XML. Build loads a file, finds the
' ApplicationProfile element and passes its ApPoint children to _loadProfile. _loadProfile turns
' each point into a NetworkNV, or into a NetworkCP with a parsed value when a Permanent attribute
' is present. After an item is created its type may be overridden: schedule-type points get fixed
' enum states, and other points follow a TypeOverride element through pSetOverrideType and
' pSetStructOverrideType. Save runs the other way, writing visible points through _savePoint,
' pSaveFieldsOverride and pSaveOverridenType in the element and attribute shape the reader
' expects, so a change on one side must be matched on the other.
Imports System.Xml
Imports System.Xml.XPath
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Exceptions
Imports JALBERIO.Common.Utilities


Namespace JALBERIO.FX.Profiles

	'''<summary>ApdNetworkProfileBuilder</summary>
	Public Class ApdNewNetworkProfileBuilder
		Inherits NetworkProfileBuilder

#Region "---   Constants   ------------"

		''' <summary>
		''' XPath to the profile element; the leading double slash matches a Configuration element
		''' at any depth.
		''' </summary>
		Public Const XML_APP_PROFILE As String = "//Configuration/ApplicationProfile"
		''' <summary>
		''' Element name of one point, used as the relative XPath when reading and as the element
		''' name when saving.
		''' </summary>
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
			' The type builder goes to the base class; the reading code below resolves type names
			' through moSNVTTypeBuilder.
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
			
			' A file without this element yields Nothing here, and the element overload then fails
			' on CreateNavigator.
			Dim profEl As XmlElement = DirectCast(doc.SelectSingleNode(XML_APP_PROFILE), XmlElement)
			
			Return Build(profEl)
			
		End Function
		
		''' <summary>Builds a network profile from XML element.</summary>
		Public Overrides Function Build(ByVal profEl As XmlElement) As NetworkProfile
			Dim nav As XPathNavigator
			Dim it As XPathNodeIterator
			Dim netProfile As NetworkProfile
			
			nav = profEl.CreateNavigator()
			' Selects only the ApPoint elements directly under the profile element, in document
			' order.
			it = nav.Select(XML_POINTS)
			
			msName = ""
			' InnerBuild returns Object, so the result is cast back to NetworkProfile.
			netProfile = DirectCast(InnerBuild(it), NetworkProfile)
			
			Return netProfile
		End Function

		
	''' <summary>
	''' Creates an ApplicationProfile element owned by doc but does not attach it, so the caller
	''' must append the returned node. NVs are written before CPs, and points that are not visible
	''' are skipped inside _savePoint.
	''' </summary>
	Public shared Function Save(ByVal doc as XmlDocument, ByVal profile as NetworkProfile) as XmlNode

     	' Main node 
        Dim node AS xmlNode = doc.CreateNode(XmlNodeType.Element,"ApplicationProfile", "")
		
		' Save NV points.
     	For each item as NetworkNV in profile.NVs
     		_savePoint(doc,node,item,false)
     	Next
		
		' Save CP points.
     	For each item as NetworkCP in profile.CPs
     		' True marks the point as permanent, which adds the Value and Permanent entries the
     		' reader uses to tell CPs from NVs.
     		_savePoint(doc,node,item,true)
     	Next
		
		Return node
    End Function

#End Region
#Region "---   Non-Public Methods   ---"

		''' <summary>Uses the XPath iterator to parse the profile object.</summary>
		Protected Overloads Function InnerBuild(ByVal it As XPathNodeIterator) As Object
			
			Dim netProfile As NetworkProfile = Nothing
			
			' Generate a profile, since we know that it will be a network profile.
			netProfile = _loadProfile(it)
			Return netProfile

		End Function

		''' <summary>
		''' Writes one visible item as an ApPoint element with an ExtendedInfo child; hidden items
		''' produce nothing. count starts at zero for each point and is passed by reference, so the
		''' field recursion creates the struct TypeOverride wrapper only once per point.
		''' </summary>
		Private Shared Sub _savePoint(ByVal doc as XmlDocument, ByVal mainNode as XmlNode, ByVal item as NetworkItem, ByVal isPermanent as Boolean)
     		Dim node as XmlNode
     		Dim count As Integer
     		If item.IsVisible Then
     			' Save point information.
     			Dim basicInfoElems(5) as String
     			' Permanent points get six Name=value pairs and NVs get four; the names match the
     			' attributes _loadProfile reads. Direction is written as In or Out because the
     			' reader treats anything other than In as output.
     			If (isPermanent) Then
		     		basicInfoElems(0) = "Key="  & item.PointKey
		     		basicInfoElems(1) = "Name=" & item.Name
		     		basicInfoElems(2) = "Direction=" & IIf(item.Direction=eDirection.Input,"In","Out")
		     		basicInfoElems(3) = "Type=" & item.Type.NumericID
		     		basicInfoElems(4) = "Value=" & item.Value.ToString()
		     		basicInfoElems(5) = "Permanent=1"
     		     	node = XMLUtility.AddNode(doc,mainNode,XML_POINTS,Nothing,basicInfoElems)
     		     Else
		     		' Reallocated to four slots so only the four NV pairs are passed, without the
		     		' Value and Permanent slots.
		     		basicInfoElems = New String(3) {}
		     		basicInfoElems(0) = "Key="  & item.PointKey
		     		basicInfoElems(1) = "Name=" & item.Name
		     		basicInfoElems(2) = "Direction=" & IIf(item.Direction=eDirection.Input,"In","Out")
		     		basicInfoElems(3) = "Type=" & item.Type.NumericID
     		     	node = XMLUtility.AddNode(doc,mainNode,XML_POINTS,Nothing,basicInfoElems)
     		     End If
		     		     	
	     	' Save extended information.
	     	Dim extInfoElems(1) As String
	     	' On load these are parsed back with GraphicPoint.Parse and Short.Parse, so their
	     	' ToString forms must stay parseable by those methods.
	     	extInfoElems(0) = "Location=" & item.Location.ToString()
	     	extInfoElems(1) = "ExportIndex=" & item.ExportIndex.ToString()
	     	Dim extendedEl as XmlNode = XMLUtility.AddNode(doc,node,"ExtendedInfo",Nothing,extInfoElems)
	     	
	     	' Save type items.
	     	If item.TypeOverride IsNot Nothing Then
			    ' A whole-item override is written as ExtendedInfo/TypeOverride, the path the
			    ' reader looks up.
			    Dim typeOverrideElem As XmlNode = XMLUtility.AddNode(doc, extendedEl, "TypeOverride")
				pSaveOverridenType(doc, DirectCast(typeOverrideElem, XmlElement), item)
			End If
	     	
	     	' Save fields for case of struct .
	     	If (item.Fields IsNot Nothing) Then
	     		' Struct fields are scanned only for leaf overrides; count stays zero until the
	     		' first one is written.
	     		pSaveFieldsOverride(doc, DirectCast(extendedEl, XmlElement), Nothing, item.Fields, "",count)
	     	End If
	     	
     	End If

	    End Sub

	    ' Recursives save the fields that have overriden types.
		Private Shared Sub pSaveFieldsOverride(ByVal doc As XmlDocument, _
											   ByVal oExtElement As XmlElement, _
											   ByRef oFieldsElement As XmlElement, _
											   ByVal fields As IFieldItems, _
											   ByVal parentName As String, _
											   ByRef count As Integer)
			' Walks the field tree depth first: a field with its own Fields recurses, and a leaf
			' with a TypeOverride becomes a Field element. The first such leaf (count 0) creates a
			' TypeOverride Type=Struct element with a Fields child under ExtendedInfo and returns
			' it through the ByRef oFieldsElement, so later leaves, even in deeper calls, append
			' to the same Fields element.
			Dim oFieldElement As XmlElement = Nothing
			
		    For Each item As INetworkItem In fields
		    	
   		    	If item.Fields Is Nothing Then
					
		    		  
					' if the item isn't an struct then save its values.
					If (item.TypeOverride IsNot Nothing) Then
						' Create the main fields element.
						
						' If is the first field then generate the auxiliary nodes for the fields.
						If (count = 0)
							Dim typeElem as XmlElement = doc.CreateElement("TypeOverride")
							typeElem.SetAttribute("Type","Struct")
							oExtElement.AppendChild(typeElem)
							oFieldsElement =  doc.CreateElement("Fields")
							typeElem.AppendChild(oFieldsElement)

						End If
						
						' Generate the node.
						oFieldElement = doc.CreateElement("Field")
						' The prefix is only the immediate parent's name: leaf b inside struct
						' field a is saved as a.b, and leaf c under a.b is saved as b.c.
						' pSetStructOverrideType applies the same rule when reading.
						oFieldElement.SetAttribute("Name",parentName & item.Name)
						oFieldsElement.AppendChild(oFieldElement)
						
						' Insert the fields.
						pSaveOverridenType(doc, oFieldElement,item)
						
						' Only written leaves are counted, so a struct with no overridden field
						' adds no struct TypeOverride to ExtendedInfo.
						count+=1
					
					End If
										
				Else
					' The items has fields so save it as well.
					pSaveFieldsOverride(doc, oExtElement, oFieldsElement, item.Fields, item.Name & ".",count)
				End If
				
			Next
		End Sub
	    
		''' <summary>
		''' Sets the element's Type attribute from the override. An enum gets Enum plus a States
		''' list of State Value/Name pairs, and a NumericType gets its numeric ID, which the reader
		''' passes back to the type builder as a type name. Any other override kind leaves the
		''' element without a Type attribute.
		''' </summary>
		Private Shared Sub pSaveOverridenType(ByVal doc As XmlDocument, ByVal oFatherElem As XmlElement, ByVal overrideItem as INetworkItem)
		    Dim child As XmlElement
		    Dim sType as string = ""
		    If (TypeOf(overrideItem.TypeOverride) Is EnumType) Then
		    	oFatherElem.SetAttribute("Type","Enum")
		    	sType = "Enum"
		    ElseIf (TypeOf(overrideItem.TypeOverride) Is NumericType)
		    	oFatherElem.SetAttribute("Type",overrideItem.TypeOverride.NumericID.ToString())	
		    	sType = "Numeric"
		    End If
		    
		    If sType = "Enum" Then
		    	Dim eElement As XmlElement
		    	eElement = doc.CreateElement("States")
		    	oFatherElem.AppendChild(eElement)
		    	
		    	Dim stateItem As JALBERIO.Common.Types.IState
		    	Dim stateElement as XmlElement
		    	' The reader parses State values with Int32.Parse, so each must be an integer
		    	' string.
		    	For Each stateItem in CType(overrideItem.TypeOverride,EnumType).States
		    		 stateElement = doc.CreateElement("State")
		    		 eElement.AppendChild(stateElement)
		    		 stateElement.SetAttribute("Value", stateItem.Value.ToString())
		    		 stateElement.SetAttribute("Name", stateItem.Name)
		    	Next
		    	
		    End If
		End Sub
        
		
		''' <summary>Creates a new network profile fromt he file content.</summary>
		Private Function _loadProfile	(ByVal it As XPathNodeIterator) _
										As NetworkProfile
			' Both counters start at zero on each call and number keys per kind in document order:
			' NV, CP, NV gives NV1, CP1, NV2.
			Dim permanentCpN As Integer, nvN As Integer
			Dim item As NetworkItem
     	
     		Dim netProfile As NetworkProfile = New NetworkProfile   
     		 Do While it.MoveNext()
		     	Dim sValue As String=""
		     	Dim pointKey As String, pointName As String, direction As String, typeName As String
                 
		     	Dim currentNav As XPathNavigator = it.Current
		     	' Key, Name, Direction and Type attributes and an ExtendedInfo element with
		     	' Location and ExportIndex are required; when one is missing the lookup returns
		     	' Nothing and the next member access throws.
		     	pointKey = currentNav.SelectSingleNode("@Key").Value
		     	pointName = currentNav.SelectSingleNode("@Name").Value
		     	direction = currentNav.SelectSingleNode("@Direction").Value
		     	typeName = currentNav.SelectSingleNode("@Type").Value
		     	' Only the presence of Permanent decides between CP and NV; its value is not read.
		     	Dim checker As XPathNavigator = currentNav.SelectSingleNode("@Permanent")
     			Dim location As GraphicPoint = GraphicPoint.Parse(currentNav.SelectSingleNode("ExtendedInfo").GetAttribute("Location",""))
     			Dim exportIndex As String = currentNav.SelectSingleNode("ExtendedInfo").GetAttribute("ExportIndex","")


		       	' Create the type.
		     	dim itemType as JALBERIO.Common.Types.Type  = moSNVTTypeBuilder.Build(typeName)
		     	dim specialType As eSpecialType
			    Dim enumStates as States
			    Dim itemTypeStr as String
			    
		     	If (checker Is Nothing)	Then
		     		' Any direction other than exactly In, including Out, yields an output NV.
		     		If (direction="In") Then
						item = New NetworkNV(pointName, itemType, eDirection.Input)
					Else
						item = new NetworkNV(pointName, itemType, eDirection.Output)
			     	End If
			     	nvN+=1
			     	' For the first NV this gives PGeneric_Profile\NVS\NV1; the file's own Key is
			     	' kept separately as PointKey.
			     	item.Key = String.Concat("P","Generic_Profile","\NVS\NV", CStr(nvN))
     		     	    
			      	netProfile.AddItem(item)
		     		
		     	Else
			    	checker = it.Current.SelectSingleNode("@Value")
			    	' A permanent point must carry a Value because the CP's value is created from
			    	' it by the item's type.
			    	If checker Is Nothing Then Throw New ApdFormatException(pointName & ": Value is mandatory for Permanent points.")
					item = new NetworkCP(pointName, itemType)
		     		sValue=checker.Value
		     		item.Value = item.Type.CreateValue(sValue)
			     	permanentCpN+=1
			     	item.Key = String.Concat("P","Generic_Profile","\CPS\CP", CStr(permanentCpN))
		     		netProfile.AddItem(CType(item, NetworkCP))
		     	End If
			    ' Short.Parse throws on an empty or out-of-range ExportIndex, such as 40000.
			    item.ExportIndex = short.Parse(exportIndex)
			    item.Location = location
			    
		    
			    item.PointKey = pointKey
			    
			    ' Schedule types always get the fixed enum overrides, and any TypeOverride in the
			    ' file is ignored for them.
			    specialType = SNVTTypeBuilder.GetSpecialType(item.Type)
			    if (specialType = eSpecialType.Schedule) Then
			    	pSetDefaultOverrideForSchedulers(item)
			    Else
		        	' Without a TypeOverride element the item keeps the type built from its Type
		        	' attribute.
		        	Dim typeOverrideNav As XPathNavigator = currentNav.SelectSingleNode("ExtendedInfo/TypeOverride")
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
			
		   	' Requires a two-level structure in which each top-level field has its own Fields.
		   	' Only the second-level fields are matched by numeric type ID, and unmatched ones keep
		   	' their types.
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
            ' Enum rebuilds the states from States/State, and Struct walks the Fields child field
            ' by field. Any other string, such as a saved numeric ID, is passed to the type
            ' builder as a type name.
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
		''' Matches each leaf field to a Field element using the same immediate-parent prefix the
		''' saver writes, for example a.b. Leaves without a matching element keep their type, and
		''' struct fields recurse with their own name as the prefix.
		''' </summary>
		Private Sub pSetStructOverrideType(ByVal fields As IFieldItems, ByVal xParentNavigator As XPathNavigator, ByVal parentName As String)

 		Dim sName As String
 		Dim xFieldParent As XPathNavigator
 		
	 		For Each item As INetworkItem In fields
	   			If (item.Fields Is Nothing)
	   				sName = parentName & item.Name
	   				xFieldParent = xParentNavigator.SelectSingleNode("Field[@Name='" & sName & "']")
					If Not xFieldParent Is Nothing
						' Going back through pSetOverrideType lets a field's override be Enum or a
						' plain type name, read from that Field element.
						pSetOverrideType(item , xFieldParent.GetAttribute("Type","") ,xFieldParent )
	   				End If
				Else
					pSetStructOverrideType(item.Fields, xParentNavigator, item.Name & ".")
				End If
			Next	
		End Sub


#End Region

	End Class

End Namespace
