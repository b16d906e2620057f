' Exposes COM-callable entry points that turn XML descriptions of an application or a single
' object into compiled output for a device. CompileExtendedArea loads an application and attaches
' the events, trends and testing data the device supports. It then compiles the extended area and
' writes it as hex sections, with exported address-book entries, into a new XML document.
' UpdateExtendedArea merges compiled display areas into an extended area and re-derives descriptor
' counts, offsets, sizes and checksums. CompileExtendedArea, CompileN2Object and CompileIomObject
' read database paths from the connections SetDBPath stores, so SetDBPath must be called before
' them.
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Interop.Compilers.Objects
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Compilers.Objects
Imports JALBERIO.FX.Compilers.Objects.Interfaces
Imports JALBERIO.FX.Compilers
Imports JALBERIO.Common.UoM
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.Applications
Imports JALBERIO.Common.Utilities
Imports JALBERIO.FX.Objects.Gateway
Imports JALBERIO.FX.Objects.Iom
Imports JALBERIO.FX.Objects
Imports JALBERIO.Common.Services
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.AddressBooks
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.Types


''' <summary>
''' Apart from the database connections the class keeps no state; each call parses its own XML input
''' and builds a fresh output document.
''' </summary>
Public Class CompilersInterop

#Region "Inner Definitions"

	''' <summary>
	''' Names written to the output document: the extended-area root and its export container, which
	''' holds one Section per compiled byte area.
	''' </summary>
	Private Const XML_EXT_APP_ELEM As String = "ExtendedApplication"
	Private Const XML_EXT_EXPORT_ELEM As String = "ExportExtended"

	Private Const XML_SECTION_ELEM As String = "Section"
	Private Const XML_POSITION_ATTR As String = "Position"
	Private Const XML_DESCRIPTION_ATTR As String = "Description"

	''' <summary>
	''' Input nodes of the application XML; both feed the CompileDictionary that maps point keys to
	''' item types for trends, testing and compilation.
	''' </summary>
	Private Const XML_APPLICATION_POINTS As String = "ApplicationPoints"
	Private Const XML_DEVICE_POINTS As String = "DevicePoints"

	''' <summary>
	''' Optional children of the application root, each processed only when present; events and
	''' trends also need device support.
	''' </summary>
	Private Const XML_TESTING_TABLE_ELEM As String = "VAVTestingTable"
	Private Const XML_EVENTS_ELEM As String = "Events"

	Private Const XML_TRENDS_AREA_ELEM As String = "Trends_Area"
	Private Const XML_TREND_EVENT_ELEM As String = "TrendEvent"

	'AddressBook extended area
	Private Const XML_ADD_BOOK_ELEM As String = "AddressBook"
	''' <summary>
	''' The contact, address and parameter reference elements share the name "Reference" and are
	''' told apart only by their parent element.
	''' </summary>
	Private Const XML_CONTACT_ELEM As String = "Contact"
	Private Const XML_CONTACTS_ELEM As String = "Contacts"
	Private Const XML_CONTACT_KEY_ELEM As String = "Key"
	Private Const XML_CONTACT_REF_ELEM As String = "Reference"
	Private Const XML_ADDRESS_ELEM As String = "Address"
	Private Const XML_ADDR_REF_ELEM As String = "Reference"
	Private Const XML_PARAMETER_ELEM As String = "Parameter"
	Private Const XML_PARAMETERS_ELEM As String = "Parameters"
	Private Const XML_PARAM_KEY_ELEM As String = "Key"
	Private Const XML_PARAM_REF_ELEM As String = "Reference"

#End Region

#Region "Fields"

	''' <summary>
	''' Byte length of one descriptor entry; multiplying a descriptor count by it gives how far the
	''' data after the descriptors moves, e.g. three new descriptors shift every existing area
	''' offset by 30.
	''' </summary>
	Private Const DESCRIPTOR_SIZE As Integer = 10

	''' <summary>
	''' Keys into an extended area's CDBAreas collection: global descriptors area, global fixed area
	''' and global variable area; the code treats a Nothing variable area as absent.
	''' </summary>
	Private Const EXTENDED_AREA_ID As Short = 60
	Private Const GLOBAL_DESCRIPTORS_AREA_ID As Short = 61
	Private Const GLOBAL_FIXED_AREA_ID As Short = 62
	Private Const GLOBAL_VARIABLE_AREA_ID As Short = 63

	Private moDBConnects As JALBERIO.Common.DBConnections

#End Region

	''' <summary>
	''' Replaces any previous connections; the compile methods take their file paths from the
	''' connections built from dbPath.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(True)> _
	Public Sub SetDBPath(ByVal dbPath As String)
		moDBConnects = New JALBERIO.Common.DBConnections(dbPath)
	End Sub

	''' <summary>
	''' Returns XML rooted at ExtendedApplication with the compiled extended area as hex sections
	''' and, when the application has an address book, the exported contacts and device parameters.
	''' apxStream must be well-formed XML; n2TableStream is handed unchanged to
	''' ApplicationCompiler.CompileExtendedArea.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(True)> _
	Public Function CompileExtendedArea(ByVal apxStream As String, ByVal n2TableStream As String) As String
		Dim AppMngr As ApplicationManager
		Dim eventNode, trendEventNode As Xml.XmlNode
		Dim tstElem As Xml.XmlElement
		Dim eventElem As Xml.XmlElement
		Dim xmlAppDoc As Xml.XmlDocument
		Dim compInfo As CompileDictionary
		Dim Oinfos As List(Of IObjectCompilingInfo) = Nothing
		Dim ciBuilder As CompilingInfoBuilder
		Dim eventMngr As EventManager
		Dim eventsColl As EventsCollection
		Dim trendEventElem As Xml.XmlElement
		Dim trendEventManager As SysEventMngrAttrBase
		Dim sysEvent As SystemEvent
		Dim sysEventManager As SysEventMngrNodeBase
		Dim trdEvent As TrendEvent
		Dim trendElem As Xml.XmlElement
		Dim trendMngr As TrendManager
		Dim trends As TrendsCollection
		Dim typeEx As TypeBuilderEx
		Dim trendUoM As String
		Dim NVOExtAp As ExtendedArea
		Dim newRoot As Xml.XmlElement
		Dim compilerCon As Xml.XmlDocument
		Dim targetApp As Applications.Application
		Dim dapp As DeviceApplication
		Dim dev As Device

		xmlAppDoc = New Xml.XmlDocument
		compilerCon = New Xml.XmlDocument

		xmlAppDoc.LoadXml(apxStream)
		newRoot = xmlAppDoc.DocumentElement

		With moDBConnects
			AppMngr = New ApplicationManager(.SnvtPath, .MCTablePath, .OEMTablePath, .DevicesPath, .ObjectsPath)
		End With

		targetApp = AppMngr.LoadInteropApplication(newRoot)
		' Only the first device application is used; its Device supplies the event, trend and
		' service capabilities checked below.
		dapp = targetApp.DeviceApplications(0)
		dev = dapp.Device

		' The type builder resolves item types both for trend unit conversion and for the area
		' compiler.
		typeEx = TypeBuilderEx.GetInstance(moDBConnects.SNVTFile)
		eventNode = newRoot.SelectSingleNode(XML_APPLICATION_POINTS)
		trendEventNode = newRoot.SelectSingleNode(XML_DEVICE_POINTS)
		' The same dictionary is shared by unit conversion, the testing-table builder and the
		' final compile.
		compInfo = New CompileDictionary(eventNode, trendEventNode)

		sysEventManager = New SysEventMngrNodeBase

		'check if the device supports Event
		eventElem = CType(newRoot.SelectSingleNode(XML_EVENTS_ELEM), Xml.XmlElement)
		' Events are loaded only when the Events element exists and the device supports them;
		' otherwise no events from this input reach the application.
		If Not eventElem Is Nothing AndAlso dev.SupportsEvents Then
			'create the event broadcasting and build event
			sysEvent = sysEventManager.BuildSystemEvent(dev.EventSettings)
			eventMngr = New EventMngrAttrBase
			eventsColl = eventMngr.Build(eventElem)
			dapp.LoadEvents(New List(Of JALBERIO.Common.Events.IEvent)(eventsColl.Cast(Of JALBERIO.Common.Events.IEvent)()))
		End If

		'find the TrendEvent element and check if the device supports Trends
		trendElem = CType(newRoot.SelectSingleNode(XML_TRENDS_AREA_ELEM), Xml.XmlElement)
		' Trends follow the same rule: the Trends_Area element must exist and the device must
		' support trends.
		If Not trendElem Is Nothing AndAlso dev.SupportsTrends Then
			'build the trendEvent out of trendEvent grand node and the devConfig
			trdEvent = sysEventManager.BuildTrendEvent(dev.TrendSettings, typeEx)
			trendEventElem = CType(trendElem.SelectSingleNode(XML_TREND_EVENT_ELEM), Xml.XmlElement)
			'build trendEventManager (contains method to update the trendEvent
			'trend event is writable only when the grand node exists.
			trendEventManager = New SysEventMngrAttrBase
			If Not trendEventElem Is Nothing Then
				'update the trendEvent object
				trendEventManager.UpdateTrendEvent(trdEvent, trendEventElem)
			End If
			' The trend event is loaded before the trends themselves, whether or not a TrendEvent
			' child updated it.
			dapp.TrendContainer.LoadTrendEvent(trdEvent)

			trendMngr = New TrendMngrAttrBase
			trends = trendMngr.Build(trendElem)
			' Trends_Area must carry a TrendUoM attribute: GetNamedItem returns Nothing when it is
			' absent and reading Value then fails.
			trendUoM = trendElem.Attributes.GetNamedItem("TrendUoM").Value

			' Conversion IDs are set on the trend objects before LoadTrends, so the container
			' receives trends that already carry them.
			pSetUnitConversionID(compInfo, trendUoM, typeEx, trends)
			dapp.TrendContainer.LoadTrends(New List(Of JALBERIO.Common.Trends.ITrend)(trends.Cast(Of JALBERIO.Common.Trends.ITrend)()))
		End If

		tstElem = CType(newRoot.SelectSingleNode(XML_TESTING_TABLE_ELEM), Xml.XmlElement)
		' Without a VAVTestingTable element Oinfos stays Nothing and the compiler gets no testing
		' information.
		If Not tstElem Is Nothing Then
			ciBuilder = New CompilingInfoBuilder(tstElem, compInfo)
			Oinfos = ciBuilder.BuildCompilingInfo()
		End If

		NVOExtAp = ApplicationCompiler.CompileExtendedArea(compInfo, targetApp, typeEx, Oinfos, n2TableStream)
		' Output goes into a separate document; newRoot now refers to its ExtendedApplication
		' root, not the input.
		newRoot = XMLUtility.AddRoot(compilerCon, XML_EXT_APP_ELEM)
		' When compilation yields no area, no ExportExtended element is written at all.
		If Not NVOExtAp Is Nothing Then
			pCreateExtendedAreaNode(compilerCon, NVOExtAp)
		End If

		If Not targetApp.AddressBook Is Nothing Then
			pCreateAddBookNode(compilerCon, dev.SupportedServices, targetApp.AddressBook)
		End If

		CompileExtendedArea = compilerCon.OuterXml
	End Function

	''' <summary>
	''' Merges compiled display areas into an existing extended area and returns it re-exported.
	''' Fixed parts of displays are appended to the global fixed area; displays with a variable part
	''' go into the global variable area, which is created when none exists. Inserted descriptors
	''' shift the data after them, so offsets, descriptor counts, sizes and checksums are recomputed
	''' from the inner tables outward.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(True)> _
	Public Function UpdateExtendedArea(ByVal displaysStream As String, ByVal extendedAreaStream As String) As String
		Dim sizeCheck As Integer
		Dim newExtAppOffset As Integer
		Dim newDescSectionSize As Integer
		Dim displayTbls As DisplayArea() = Nothing
		Dim displayDscNVO As AreaDescriptorTable()
		Dim displayTblsNVO As DisplayArea() = Nothing
		Dim areasTblsNVO As CDBTable()
		Dim NVOGlobalInfo(0) As CDBArea
		Dim globalDsc As GlobalDescriptorTable()
		Dim index As Integer
		Dim indexGb As Integer
		Dim indexSb As Integer
		Dim dispCompiled As Integer
		Dim dispNVO As CDBAreas
		Dim newExApp As ExtendedArea
		Dim extAppDescriptorTable As DescriptorHeaderTable = Nothing
		Dim extAppExtendedTable As ExtendedHeaderTable
		Dim newGenExtAppVarTblSz As Integer
		Dim newGenExtAppFixTblSz As Integer
		Dim indexRecOldGblVar As Integer
		Dim extAppSizeDescSec As Integer
		Dim extAppOldOff As Integer
		Dim extAppOldSize As Integer
		Dim eaOldVarRgTbl As DescriptorHeaderTable = Nothing
		Dim eaNewRgTbl As DescriptorHeaderTable = Nothing
		Dim eaOldRgDescTbl As GlobalDescriptorTable = Nothing
		Dim eaOldVarDescTbl As GlobalDescriptorTable = Nothing
		Dim eaDescRegArea As AreaDescriptorTable
		Dim eaOldRegularArea As GlobalDescriptorsArea
		Dim descriptorCompiled As AreaDescriptorTable()
		Dim areaCompiled As CDBTable()
		Dim xmlDisplayDoc As New Xml.XmlDocument
		Dim xmlNVODoc As New Xml.XmlDocument
		Dim xmlExtAppDoc As New Xml.XmlDocument
		Dim dspAppDecomp As ApplicationDecompiler
		Dim extAppXml As Xml.XmlElement

		' *******************************
		' *** COMPILE DISPLAY AREA    ***
		' *******************************
		xmlDisplayDoc.LoadXml(displaysStream)
		xmlNVODoc.LoadXml(extendedAreaStream)
		dspAppDecomp = New ApplicationDecompiler()
		dispNVO = dspAppDecomp.LoadDisplayArea(xmlDisplayDoc.DocumentElement)
		newExApp = dspAppDecomp.LoadExtendedArea(xmlNVODoc.DocumentElement)
		' Get the three global area from NVO file
		eaOldRegularArea = CType(newExApp.CDBAreas.Item(GLOBAL_DESCRIPTORS_AREA_ID), GlobalDescriptorsArea)
		Dim gblFixedArea As GlobalArea = CType(newExApp.CDBAreas(GLOBAL_FIXED_AREA_ID), GlobalArea)
		Dim eaGblVarArea As GlobalArea = CType(newExApp.CDBAreas(GLOBAL_VARIABLE_AREA_ID), GlobalArea)
		' Get the three GlobalDescriptor table
		For Each table As CDBTable In eaOldRegularArea.Tables
			If TypeOf table Is DescriptorHeaderTable Then
				extAppDescriptorTable = CType(table, DescriptorHeaderTable)
			ElseIf TypeOf table Is GlobalDescriptorTable Then
				If CType(table, GlobalDescriptorTable).DescriptorID = eAreaType.Fixed_Area Then
					eaOldRgDescTbl = CType(table, GlobalDescriptorTable)
				Else
					eaOldVarDescTbl = CType(table, GlobalDescriptorTable)
				End If
			End If
		Next
		' Every display goes into displayTbls for the fixed-area compile; only those that also
		' have a variable area are collected, one slot at a time, into displayTblsNVO.
		If Not dispNVO Is Nothing Then
			sizeCheck = dispNVO.Count - 1
			displayTbls = New DisplayArea(sizeCheck) {}

			For i As Integer = 0 To sizeCheck
				displayTbls(i) = CType(dispNVO(i), DisplayArea)

				If Not dispNVO(i).Area(eAreaType.Variable_Area) Is Nothing Then
					ReDim Preserve displayTblsNVO(dispCompiled)
					displayTblsNVO(dispCompiled) = CType(dispNVO(i), DisplayArea)
					dispCompiled += 1
				End If
			Next
		End If

		descriptorCompiled = ApplicationCompiler.CompileDescriptorsTable(displayTbls, eAreaType.Fixed_Area)
		areaCompiled = ApplicationCompiler.CompileAreasTable(displayTbls, eAreaType.Fixed_Area)
		' Total bytes the new fixed-area descriptors occupy, e.g. 4 displays give 40.
		extAppSizeDescSec = descriptorCompiled.Length * DESCRIPTOR_SIZE

		' Update the reference of the area for the descriptor table
		For Each table As CDBTable In gblFixedArea.Tables
			If TypeOf table Is DescriptorHeaderTable Then
				eaOldVarRgTbl = CType(table, DescriptorHeaderTable)
				indexRecOldGblVar += 1
			ElseIf TypeOf table Is AreaDescriptorTable Then
				eaDescRegArea = CType(table, AreaDescriptorTable)
				' The display area stars with the descriptor area and after the regular variable area
				newExtAppOffset = extAppSizeDescSec + eaDescRegArea.ReferencedAreaOffset
				eaDescRegArea.UpdateReferencedAreaOffset(newExtAppOffset)
				indexRecOldGblVar += 1
			End If
		Next

		' Each new descriptor points just past the area of the descriptor before it, so new areas
		' are laid out back to back: a predecessor at offset 60 with size 25 gives 85.
		' extAppSizeDescSec now holds that previous size, not the descriptor total; extAppOldSize
		' sums the bytes of the tables added here.
		For index = 0 To descriptorCompiled.Length - 1
			extAppSizeDescSec = CType(gblFixedArea.Tables(indexRecOldGblVar - 1), AreaDescriptorTable).ReferencedAreaSize
			extAppOldOff = CType(gblFixedArea.Tables(indexRecOldGblVar - 1), AreaDescriptorTable).ReferencedAreaOffset

			descriptorCompiled((index)).UpdateReferencedAreaOffset(extAppSizeDescSec + extAppOldOff)
			gblFixedArea.AddTable(CType(descriptorCompiled((index)), CDBTable), indexRecOldGblVar)
			extAppOldSize += descriptorCompiled((index)).Area.Length()

			indexRecOldGblVar += 1
		Next

		' Area tables are appended after all descriptors. newGenExtAppVarTblSz adds each area plus
		' one descriptor, e.g. areas of 30 and 50 bytes give 100, and becomes the fixed
		' descriptor's referenced size below.
		For indexGb = 0 To areaCompiled.Length - 1
			gblFixedArea.AddTable(areaCompiled(indexGb))
			extAppOldSize += areaCompiled(indexGb).Area.Length

			newGenExtAppVarTblSz = newGenExtAppVarTblSz + areaCompiled(indexGb).Area.Length() + DESCRIPTOR_SIZE
		Next


		' Update Pointer number to the correct one
		eaOldVarRgTbl.UpdateNumberOfDescriptors((indexRecOldGblVar - 1))
		eaOldVarRgTbl.UpdateSize(extAppOldSize)
		eaOldVarRgTbl.UpdateChecksum(ApplicationCompiler.CalculateChecksum(gblFixedArea, eaOldVarRgTbl))

		' Update the referenced area size
		eaOldRgDescTbl.UpdateReferencedAreaSize(newGenExtAppVarTblSz)
		'*******************************

		If Not displayTblsNVO Is Nothing Then
			' No variable area yet: one is compiled from the variable displays, added to the
			' extended area and described by a new global descriptor appended to the descriptors
			' area.
			If eaGblVarArea Is Nothing Then
				' Compile Global Area need a array
				NVOGlobalInfo(0) = ApplicationCompiler.CompileGlobalArea(displayTblsNVO, eAreaType.Variable_Area)
				globalDsc = ApplicationCompiler.CompileGlobalDescriptorsTable(NVOGlobalInfo)

				' Update the Descriptor table with new information
				extAppDescriptorTable.UpdateNumberOfDescriptors(2)
				extAppDescriptorTable.UpdateSize(DESCRIPTOR_SIZE)
				newExApp.CDBAreas.Add(NVOGlobalInfo(0))

				' Update and add the new table in the gbl descr area regular
				eaOldRegularArea.AddTable(globalDsc(0))
				newGenExtAppFixTblSz = NVOGlobalInfo(0).Area.Length()

				' The added descriptor of DESCRIPTOR_SIZE bytes moves the fixed area down by that
				' much, e.g. offset 20 becomes 30; the new variable descriptor is then placed
				' after the fixed area, at its own offset plus the fixed size plus
				' DESCRIPTOR_SIZE.
				extAppSizeDescSec = eaOldRgDescTbl.ReferencedAreaOffset
				eaOldRgDescTbl.UpdateReferencedAreaOffset(extAppSizeDescSec + DESCRIPTOR_SIZE)

				extAppSizeDescSec = globalDsc(0).ReferencedAreaOffset
				globalDsc(0).UpdateReferencedAreaOffset(extAppSizeDescSec + eaOldRgDescTbl.ReferencedAreaSize + DESCRIPTOR_SIZE)
				' Update Checksum of the EXTAPP_EXTENDED_TBL_REGULAR
				extAppDescriptorTable.UpdateChecksum(ApplicationCompiler.CalculateChecksum(eaOldRegularArea, extAppDescriptorTable))

				' Update the EXTENDED APP area with the new descriptor size
				For Each table As CDBTable In newExApp.Tables
					If TypeOf table Is ExtendedHeaderTable Then
						extAppExtendedTable = CType(table, ExtendedHeaderTable)
						' The size sums the descriptors, fixed and new variable areas plus 4; this
						' checksum is computed after the inner header checksums are already final.
						extAppExtendedTable.UpdateSize(eaOldRegularArea.Area.Length() + gblFixedArea.Area.Length() + newGenExtAppFixTblSz + 4)
						extAppExtendedTable.UpdateChecksum(ApplicationCompiler.CalculateChecksum(newExApp, extAppExtendedTable))
					End If
				Next
			Else
				' Counters are reset because the variable area repeats the fixed-area procedure:
				' shift existing descriptors, chain new descriptors after the previous area, then
				' append the areas.
				indexRecOldGblVar = 0
				extAppSizeDescSec = 0
				newExtAppOffset = 0
				extAppOldOff = 0
				extAppOldSize = 0
				newDescSectionSize = 0

				' ************************************
				' *** COMPILE THE DISPLAY AREA VAR ***
				' ************************************
				displayDscNVO = ApplicationCompiler.CompileDescriptorsTable(displayTblsNVO, eAreaType.Variable_Area)
				areasTblsNVO = ApplicationCompiler.CompileAreasTable(displayTblsNVO, eAreaType.Variable_Area)

				extAppSizeDescSec = displayDscNVO.Length * DESCRIPTOR_SIZE

				For Each table As CDBTable In eaGblVarArea.Tables
					If TypeOf table Is DescriptorHeaderTable Then
						eaNewRgTbl = CType(table, DescriptorHeaderTable)
						indexRecOldGblVar += 1
					ElseIf TypeOf table Is AreaDescriptorTable Then
						eaDescRegArea = CType(table, AreaDescriptorTable)
						newExtAppOffset = extAppSizeDescSec + eaDescRegArea.ReferencedAreaOffset
						eaDescRegArea.UpdateReferencedAreaOffset(newExtAppOffset)
						indexRecOldGblVar += 1
					End If
				Next

				For index = 0 To displayDscNVO.Length - 1
					extAppSizeDescSec = CType(eaGblVarArea.Tables(indexRecOldGblVar - 1), AreaDescriptorTable).ReferencedAreaSize
					extAppOldOff = CType(eaGblVarArea.Tables(indexRecOldGblVar - 1), AreaDescriptorTable).ReferencedAreaOffset

					displayDscNVO(index).UpdateReferencedAreaOffset(extAppSizeDescSec + extAppOldOff)
					eaGblVarArea.AddTable(CType(displayDscNVO(index), CDBTable), indexRecOldGblVar)
					extAppOldSize += displayDscNVO(index).Area.Length()

					indexRecOldGblVar += 1
				Next

				For indexSb = 0 To areasTblsNVO.Length - 1
					eaGblVarArea.AddTable(areasTblsNVO(indexSb))
					extAppOldSize += areasTblsNVO(indexSb).Area.Length

					newDescSectionSize = newDescSectionSize + areasTblsNVO(indexSb).Area.Length() + DESCRIPTOR_SIZE
				Next

				' Update Pointer number to the correct one
				eaNewRgTbl.UpdateNumberOfDescriptors((indexRecOldGblVar - 1))
				eaNewRgTbl.UpdateSize(extAppOldSize)
				eaNewRgTbl.UpdateChecksum(ApplicationCompiler.CalculateChecksum(eaGblVarArea, eaNewRgTbl))

				' Update the referenced area SIZE of the descriptor 
				eaOldVarDescTbl.UpdateReferencedAreaSize(newDescSectionSize)
				eaOldVarDescTbl.UpdateReferencedAreaOffset(eaOldRgDescTbl.ReferencedAreaSize + eaOldRgDescTbl.ReferencedAreaOffset)

				' Update Checksum of the EXTAPP_EXTENDED_TBL_REGULAR
				extAppDescriptorTable.UpdateChecksum(ApplicationCompiler.CalculateChecksum(eaOldRegularArea, extAppDescriptorTable))

				' Update the EXTENDED APP area with the new descriptor size
				For Each table As CDBTable In newExApp.Tables
					If TypeOf table Is ExtendedHeaderTable Then
						extAppExtendedTable = CType(table, ExtendedHeaderTable)
						extAppExtendedTable.UpdateSize(eaOldRegularArea.Area.Length() + gblFixedArea.Area.Length() + eaGblVarArea.Area.Length() + 4)
						extAppExtendedTable.UpdateChecksum(ApplicationCompiler.CalculateChecksum(newExApp, extAppExtendedTable))
					End If
				Next
			End If
		Else
			' With no variable displays the variable descriptor, when present, is still moved to
			' follow the fixed area, which may have grown above.
			If Not eaOldVarDescTbl Is Nothing Then
				eaOldVarDescTbl.UpdateReferencedAreaOffset(eaOldRgDescTbl.ReferencedAreaSize + eaOldRgDescTbl.ReferencedAreaOffset)
			End If
			' Update Checksum of the EXTAPP_EXTENDED_TBL_REGULAR
			extAppDescriptorTable.UpdateChecksum(ApplicationCompiler.CalculateChecksum(eaOldRegularArea, extAppDescriptorTable))

			' Update the EXTENDED APP area with the new descriptor size
			For Each table As CDBTable In newExApp.Tables
				If TypeOf table Is ExtendedHeaderTable Then
					extAppExtendedTable = CType(table, ExtendedHeaderTable)
					' Number of bytes for the extended APP OFF-LINE descriptor area does not change
					If Not eaGblVarArea Is Nothing Then
						extAppExtendedTable.UpdateSize(eaOldRegularArea.Area.Length() + gblFixedArea.Area.Length() + 4 + eaGblVarArea.Area.Length())
					Else
						extAppExtendedTable.UpdateSize(eaOldRegularArea.Area.Length() + gblFixedArea.Area.Length() + 4)
					End If
					extAppExtendedTable.UpdateChecksum(ApplicationCompiler.CalculateChecksum(newExApp, extAppExtendedTable))
				End If
			Next
		End If

		' The returned document holds only the ExtendedApplication root and its ExportExtended
		' sections.
		extAppXml = XMLUtility.AddRoot(xmlExtAppDoc, XML_EXT_APP_ELEM)
		pCreateExtendedAreaNode(xmlExtAppDoc, newExApp)

		UpdateExtendedArea = xmlExtAppDoc.OuterXml
	End Function

	''' <summary>
	''' Numeric item types, looked up through the trend key in compInfo, yield the UnitID of their
	''' unit in the chosen measure system; every other type gets "0".
	''' </summary>
	Private Sub pSetUnitConversionID(ByVal compInfo As CompileDictionary, ByVal UoM As String, ByVal typeBuilder As TypeBuilderEx, ByVal trends As TrendsCollection)
		Dim itemType As JALBERIO.Common.Types.Type
		Dim unitConvID As String = "0"
		Dim unitID As Integer

		For Each trend As JALBERIO.FX.Trends.Trend In trends
			' Reset per trend so a non-numeric trend never inherits the previous trend's ID.
			unitConvID = "0"
			itemType = typeBuilder.Build(compInfo.GetItemType(trend.Key))
			If TypeOf itemType Is JALBERIO.Common.Types.NumericType Then
				unitID = CType(itemType, INumericType).UnitsOfMeasures(_GetUoM(UoM)).UnitID
				unitConvID = unitID.ToString
			End If
			trend.SetUnitConvID(unitConvID)
		Next
	End Sub

	''' <summary>
	''' Matches "SI" and "US" case-sensitively; any other string reaches End Function without
	''' Return, so the enum's default value comes back.
	''' </summary>
	Private Function _GetUoM(ByVal UoM As String) As JALBERIO.Common.UoM.MeasureSystem
		Select Case UoM
			Case "SI" : Return MeasureSystem.SI
			Case "US" : Return MeasureSystem.US
			Case Else
		End Select
	End Function

	''' <summary>
	''' Replaces objStream, an object's XML, with its compiled export. A root named O_GATEWAY_ID in
	''' any letter case selects a gateway compiler by DevType; any other root name is built as an
	''' object of that name and exported with RoomSensorCompiler.
	''' </summary>
	Public Sub CompileN2Object(ByRef objStream As String)
		Dim gwMngr As GwObjectManager
		Dim gwNode As AppObject
		Dim compiler As ObjectCompiler = Nothing
		Dim gwCompiler As JALBERIO.FX.Compilers.Objetcs.ObjectCompiler = Nothing

		Dim objXmlDoc As New Xml.XmlDocument
		Dim typeEx As TypeBuilderEx
		Dim devType As String = ""
		Dim rootName As String
		Dim debugFolder As String
		Dim CurrentProcessName As String
		Dim debugFlagStr As String
		Dim devSubtype As String = ""
		Dim objNode As Xml.XmlNode
		Dim debugFlag As Boolean

		objXmlDoc.LoadXml(objStream)
		typeEx = TypeBuilderEx.GetInstance(moDBConnects.SNVTFile)
		typeEx.SetNVOTablesPaths(moDBConnects.OEMTablePath, moDBConnects.MCTablePath)

		' Unless running as TESTER.VSHOST, a user-level DEBUG variable of exactly "1" saves the
		' input XML under the desktop's XMLCompile folder with a new GUID name, one file per call.
		CurrentProcessName = System.Diagnostics.Process.GetCurrentProcess.ProcessName
		If CurrentProcessName.ToUpper <> "TESTER.VSHOST" Then
			debugFlagStr = System.Environment.GetEnvironmentVariable("DEBUG", EnvironmentVariableTarget.User)

			If Not String.IsNullOrEmpty(debugFlagStr) Then
				debugFlag = (debugFlagStr = "1")
				If debugFlag Then
					debugFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
					debugFolder = IO.Path.Combine(debugFolder, "XMLCompile")
					If Not System.IO.Directory.Exists(debugFolder) Then System.IO.Directory.CreateDirectory(debugFolder)
					objXmlDoc.Save(IO.Path.Combine(debugFolder, Guid.NewGuid.ToString & ".xml"))
				End If
			End If
		End If

		rootName = objXmlDoc.DocumentElement.Name
		If rootName.ToUpper = "O_GATEWAY_ID" Then
			objNode = objXmlDoc.DocumentElement
			' DevType must be present; DevSubType is optional, defaults to an empty string and is
			' used only by Sys91.
			devType = objNode.Attributes("DevType").Value
			If Not objNode.Attributes("DevSubType") Is Nothing Then _
			  devSubtype = objNode.Attributes("DevSubType").Value()

			gwMngr = New GwObjectManager()
			' The gateway object is built from the raw stream text, not from the parsed document.
			gwNode = CType(gwMngr.Build(objStream), AppObject)

			' Any device type other than N2Open and Sys91 only raises a debug assertion.
			Select Case devType
				Case "N2Open"
					gwCompiler = New JALBERIO.FX.Compilers.Objetcs.N2GatewayCompiler()

				Case "Sys91"
					compiler = New Sys91Compiler(devSubtype)

				Case Else
					Debug.Assert(False, "CompilersIterop.CompileN2Object() - Unknown protocol type: """ & devType & """")

			End Select

		Else
			Dim objMngr As ObjectBuilder
			objMngr = New ObjectBuilder(moDBConnects.ObjectsPath, typeEx)
			gwNode = objMngr.Build(rootName, objXmlDoc.DocumentElement)
			compiler = New RoomSensorCompiler()
		End If

		' Only N2Open sets gwCompiler; Sys91 and non-gateway roots set compiler instead.
		If Not gwCompiler Is Nothing Then
			objStream = gwCompiler.GetHexStream(gwNode)
		Else
			objStream = compiler.ExportObject(gwNode)
		End If
	End Sub

	''' <summary>
	''' Replaces objStream, an IOM object's XML, with its compiled export and returns the object's
	''' CDB and DDB sizes as strings through the other two ByRef parameters.
	''' </summary>
	Public Sub CompileIomObject(ByRef objStream As String, ByRef cdbSize As String, ByRef ddbSize As String)
		Dim compiler As IomCompiler = Nothing
		Dim xmlDoc As New Xml.XmlDocument
		Dim ioMngr As IomObjectManager
		Dim newRoot As Xml.XmlNode
		Dim ioNode As AppObject
		Dim typeEx As TypeBuilderEx
		Dim compModeStr As String = ""

		Dim CurrentProcessName As String
		Dim debugFolder As String
		Dim debugFlagStr As String

		xmlDoc.LoadXml(objStream)

		typeEx = TypeBuilderEx.GetInstance(moDBConnects.SNVTFile)
		typeEx.SetNVOTablesPaths(moDBConnects.OEMTablePath, moDBConnects.MCTablePath)

		' Same debug dump rule as CompileN2Object.
		CurrentProcessName = System.Diagnostics.Process.GetCurrentProcess.ProcessName
		If CurrentProcessName.ToUpper <> "TESTER.VSHOST" Then
			debugFlagStr = System.Environment.GetEnvironmentVariable("DEBUG", EnvironmentVariableTarget.User)
			If Not String.IsNullOrEmpty(debugFlagStr) Then
				If debugFlagStr = "1" Then
					debugFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
					debugFolder = IO.Path.Combine(debugFolder, "XMLCompile")
					If Not System.IO.Directory.Exists(debugFolder) Then System.IO.Directory.CreateDirectory(debugFolder)
					xmlDoc.Save(IO.Path.Combine(debugFolder, Guid.NewGuid.ToString & ".xml"))
				End If
			End If
		End If

		newRoot = xmlDoc.DocumentElement

		ioMngr = New IomObjectManager(moDBConnects)
		' The object is built from the stream before it is overwritten; both sizes come from that
		' object, not from the export string.
		ioNode = ioMngr.Build(objStream)

		compiler = New IomCompiler()
		objStream = compiler.ExportObject(ioNode)

		cdbSize = compiler.CalculateCDBSize(ioNode).ToString
		ddbSize = compiler.CalculateDDBSize(ioNode).ToString
	End Sub

	''' <summary>
	''' Appends ExportExtended under the document's existing root, so the caller must add the root
	''' first. The first Section holds the whole extended area as hex, followed by one Section per
	''' sub area in CDBAreas order; Position is left empty.
	''' </summary>
	Private Sub pCreateExtendedAreaNode(ByVal extAppDoc As Xml.XmlDocument, ByVal extendedArea As CDBArea)
		Dim export As Xml.XmlNode
		Dim description As String
		Dim tableStr As String
		Dim section As Xml.XmlNode
		Dim newRoot As Xml.XmlNode

		newRoot = extAppDoc.DocumentElement
		export = XMLUtility.AddNode(extAppDoc, newRoot, XML_EXT_EXPORT_ELEM)

		If Not extendedArea Is Nothing Then
			description = extendedArea.Description
			tableStr = ExportManager.ByteToHex(extendedArea.Area)
			section = XMLUtility.AddNode(extAppDoc, export, XML_SECTION_ELEM, tableStr)
			XMLUtility.AddAttribute(extAppDoc, section, XML_POSITION_ATTR, "")
			XMLUtility.AddAttribute(extAppDoc, section, XML_DESCRIPTION_ATTR, description)

			For Each area As CDBArea In extendedArea.CDBAreas
				If TypeOf area Is GlobalDescriptorsArea Then
					' Areas of neither global type keep the description of the preceding section.
					description = area.Description
				ElseIf TypeOf area Is GlobalArea Then
					description = area.Description
				End If

				tableStr = ExportManager.ByteToHex(area.Area)
				section = XMLUtility.AddNode(extAppDoc, export, XML_SECTION_ELEM, tableStr)

				XMLUtility.AddAttribute(extAppDoc, section, XML_POSITION_ATTR, "")
				XMLUtility.AddAttribute(extAppDoc, section, XML_DESCRIPTION_ATTR, description)
			Next
		End If
	End Sub

	''' <summary>
	''' Writes an AddressBook element with the exported contacts of every group and the device SMS
	''' parameters the display may change.
	''' </summary>
	Private Sub pCreateAddBookNode(ByVal extAppDoc As Xml.XmlDocument, ByVal devServices As Devices.Services.Services, ByVal addrBook As AddressBook)
		Dim addBookNode As Xml.XmlNode
		Dim ContactsNode As Xml.XmlNode
		Dim contactNode As Xml.XmlNode
		Dim addressNode As Xml.XmlNode
		Dim parametersNode As Xml.XmlNode
		Dim parameterNode As Xml.XmlNode
		Dim newRoot As Xml.XmlNode

		newRoot = extAppDoc.DocumentElement
		addBookNode = XMLUtility.AddNode(extAppDoc, newRoot, XML_ADD_BOOK_ELEM)
		ContactsNode = XMLUtility.AddNode(extAppDoc, addBookNode, XML_CONTACTS_ELEM)

		For Each g As Group In addrBook.Groups
			For Each c As Contact In g.Contacts
				' Each exported contact gets its key, display reference and, under Address, the
				' display reference of its SMS property.
				If c.IsExported Then
					contactNode = XMLUtility.AddNode(extAppDoc, ContactsNode, XML_CONTACT_ELEM)

					XMLUtility.AddNode(extAppDoc, contactNode, XML_CONTACT_KEY_ELEM, c.Key)
					XMLUtility.AddNode(extAppDoc, contactNode, XML_CONTACT_REF_ELEM, c.DisplayReference)

					addressNode = XMLUtility.AddNode(extAppDoc, contactNode, XML_ADDRESS_ELEM)
					XMLUtility.AddNode(extAppDoc, addressNode, XML_ADDR_REF_ELEM, _
					  c.GetProperty(eServiceType.Sms).DisplayReference)
				End If
			Next
		Next

		parametersNode = XMLUtility.AddNode(extAppDoc, addBookNode, XML_PARAMETERS_ELEM)
		' Parameters come from the device's SMS service, not from the address book.
		Dim smsservice As Devices.Services.SmsService = CType(devServices(eServiceType.Sms), Devices.Services.SmsService)
		' The device's services hold their parameters as IParameter: the reference is built from the export index.
		For Each p As IParameter In smsservice.Parameters
			' Parameters the display cannot change are skipped.
			If p.DisplayChangeable Then
				parameterNode = XMLUtility.AddNode(extAppDoc, parametersNode, XML_PARAMETER_ELEM)
				XMLUtility.AddNode(extAppDoc, parameterNode, XML_PARAM_KEY_ELEM, p.Key)
				XMLUtility.AddNode(extAppDoc, parameterNode, XML_PARAM_REF_ELEM, ExportManager.ByteToHex(ExportManager.BuildDisplayReference(p.ExportIndex, ExportManager.eDisplayRefType.ServiceParameter)))
			End If
		Next
	End Sub

End Class
