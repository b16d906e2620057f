' Builds device descriptions from per-device XML configuration files kept under a root folder, and
' most public methods load their own copy of <root>/<Device>/<Device>.xml to read a different part
' of it. Root-level elements describe the hardware: memory dimensions, limits, analog and digital
' channel sections and setup lists. Elements under FWVersion/<version> hold firmware-specific data
' such as the object limit, supported SNVTs, event, trend and notification settings, services and
' hardware resources. Build assembles a Device from both parts, while the signal, enum-type,
' service and resource builders return collections for the caller, and the two Update methods
' apply values from another XML element onto collections built earlier.
Imports System.IO
Imports System.Xml
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Resources
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Devices
	Public Class XmlDeviceBuilder
		Inherits DeviceBuilder

#Region " Constants "
		''' <summary>
		''' Names matched against element names in the device XML. The ones checked in Build's root
		''' loop must be direct children of the document element. MaxNumObjects and SupportedSNVTs
		''' are looked up under the FWVersion/&lt;version&gt; node instead, and the channel and
		''' setup names are also used by BuildHwEnumTypes to find whole sections.
		''' </summary>
		Protected Const XML_ELEM_DEV_DLL_NAME As String = "DLLName"
		Protected Const XML_ELEM_DEV_FAMILY_ID As String = "FamilyID"
		Protected Const XML_ELEM_DEV_CATEGORY As String = "Category"
		Protected Const XML_ELEM_DEV_DESCRIPTION As String = "Description"
		''' <summary>
		''' A relative path of two steps, so SelectSingleNode finds the MaxNumObjects element inside
		''' an Objects element of the chosen firmware node.
		''' </summary>
		Protected Const XML_ELEM_DEV_MAX_NUM_OBJECTS As String = "Objects/MaxNumObjects"
		''' <summary>
		''' Parent of one child element per firmware version. The child's element name is the
		''' version string itself, which is why callers build paths like
		''' FWVersion/&lt;version&gt;/HWResources.
		''' </summary>
		Protected Const XML_ELEM_DEV_FW_VERSION As String = "FWVersion"
		Protected Const XML_ELEM_DEV_APP_DIMENSION As String = "ApplicationDimension"
		Protected Const XML_ELEM_DEV_RAM_DIMENSION As String = "RamDimension"
		Protected Const XML_ELEM_DEV_BACKUP_DIMENSION As String = "BackupDimension"
		Protected Const XML_ELEM_DEV_LON_MAX_NUM_NV As String = "LONMaxNumNV"
		Protected Const XML_ELEM_DEV_LON_MAX_NUM_CP As String = "LONMaxNumCP"
		Protected Const XML_ELEM_DEV_MAX_NUM_NV As String = "MaxNumNV"
		Protected Const XML_ELEM_DEV_MAX_NUM_CP As String = "MaxNumCP"
		Protected Const XML_ELEM_DEV_MAX_SLAVES As String = "MaxSlaves"
		Protected Const XML_ELEM_DEV_AI_CHANNEL As String = "AIChannel"
		Protected Const XML_ELEM_DEV_AO_CHANNEL As String = "AOChannel"
		Protected Const XML_ELEM_DEV_DI_CHANNEL As String = "DIChannel"
		Protected Const XML_ELEM_DEV_DO_CHANNEL As String = "DOChannel"
		Protected Const XML_ELEM_DEV_DI_LED_COLORS As String = "DILedColors"
		Protected Const XML_ELEM_DEV_AI_SETUP As String = "AISetup"
		Protected Const XML_ELEM_DEV_AI_FAN_SETUP As String = "AIFanSetup"
		Protected Const XML_ELEM_DEV_AO_SETUP As String = "AOSetup"
		Protected Const XML_ELEM_DEV_SUPP_REFRIGERANT As String = "SupportedRefrigerant"
		Protected Const XML_ELEM_DEV_SUPP_SNVT As String = "SupportedSNVTs"

		''' <summary>
		''' Looked up as Treatments/NotificationTags under the firmware node in Build.
		''' </summary>
		Protected Const XML_ELEM_NOTIFICATIONTAG As String = "NotificationTags"

		''' <summary>
		''' Path pieces for FWVersion/&lt;version&gt;/Treatments/Services. Each child of Services is
		''' one service, whose own children are matched against the Name, HasDestinations,
		''' DefaultPriority, DefaultMessage and Parameters names below.
		''' </summary>
		Protected Const XML_ELEM_SERVICES As String = "Services"
		Protected Const XML_ELEM_TREATMENTS As String = "Treatments"
		Protected Const XML_ELEM_TREATS_NAME As String = "Name"
		Protected Const XML_ELEM_TREATS_HAS_DESTINATIONS As String = "HasDestinations"
		Protected Const XML_ELEM_TREATS_DEFAULT_PRIORITY As String = "DefaultPriority"
		Protected Const XML_ELEM_TREATS_DEFAULT_MESSAGE As String = "DefaultMessage"
		''' <summary>
		''' Path piece for FWVersion/&lt;version&gt;/HWResources. Each resource child carries a Name
		''' and a Parameters element.
		''' </summary>
		Protected Const XML_ELEM_HW_RESOURCES As String = "HWResources"
		Protected Const XML_ELEM_HW_RESOURCES_NAME As String = "Name"
		Protected Const XML_ELEM_PARAMETERS As String = "Parameters"

		''' <summary>
		''' Looked up directly under the firmware node. Build passes whatever is found, or Nothing,
		''' to the device's settings setters.
		''' </summary>
		Protected Const XML_ELEM_EVENTS_CONFIG As String = "EventsConfig"
        Protected Const XML_ELEM_TRENDS_CONFIG As String = "TrendsConfig"
        Protected Const XML_ELEM_TREND_STATES As String = "States"
        Protected Const XML_ELEM_CONVERSION_IDs As String = "ConversionIDs"
		Protected Const XML_ELEM_CONV_ID_NAME As String = "Name"
		Protected Const XML_ELEM_CONV_ID_UNIT As String = "Unit"


        ''' <summary>
        ''' Attribute names read on each channel element by pBuildPorts.
        ''' </summary>
        Protected Const XML_ATT_DEV_USER_NAME As String = "UserName"
		Protected Const XML_ATT_DEV_PIN_NUMBER As String = "PinNumber"
		''' <summary>
		''' Channel text has the form "&lt;count&gt;:&lt;id&gt;;&lt;id&gt;...". For example "3:A;B"
		''' gives count 3 and signal IDs A and B, while a value without ':' is the count alone.
		''' </summary>
		Protected Const NUM_CHANNEL_DELIM As String = ":"
		Protected Const SIGNAL_TYPE_DELIM As String = ";"

        ''' <summary>
        ''' Text given to the two digital states built by pBuildStatesForDigital.
        ''' </summary>
        Protected Const DIGITAL_ID As String = "Binary"
        Protected Const DIGITAL_ON As String = "On"
        Protected Const DIGITAL_OFF As String = "Off"
        Protected Const XML_MAX_EVENT As String = "MaxDisplayEvents"

        ''' <summary>
        ''' Element names of hardware resource entries; only these two are turned into objects by
        ''' BuildHWResources and UpdateResources.
        ''' </summary>
        Protected Const MODEM_HW_RESOURCE_ID As String = "F0"
        Protected Const RS232_HW_RESOURCE_ID As String = "F1"

        ''' <summary>
        ''' Element names of service entries under Services, mapped to service classes in
        ''' pBuildServices and to eServiceType in pGetServiceType.
        ''' </summary>
        Protected Const FAX_SERVICE_ID As String = "F2"
        Protected Const MAIL_SERVICE_ID As String = "F3"
        Protected Const SMS_SERVICE_ID As String = "F4"
        Protected Const WEB_SERVICE_ID As String = "F5"
        Protected Const PRINTER_SERVICE_ID As String = "F6"

#End Region

        ''' <summary>
        ''' Root folder holding one subfolder per device. Paths are built as
        ''' &lt;msPath&gt;/&lt;DeviceName&gt;/&lt;DeviceName&gt;.xml (and .ico for the icon), so the
        ''' folder and file names must equal the device name.
        ''' </summary>
        Protected msPath As String

		''' <summary>
		''' Only stores the root path; nothing is read until a Build or Update method runs.
		''' </summary>
		Public Sub New(ByVal Path As String)
			msPath = Path
		End Sub

		''' <summary>
		''' Gets device configuration information from an xml file
		''' </summary>
		''' <param name="DeviceName">Devcie to get information for.</param>
		Public Overrides Function Build(ByVal DeviceName As String, ByVal FWVersion As String) As Device

			' Loads the device XML and scans the root-level elements for dimensions, limits and
			' channels. It then switches to the FWVersion/<FWVersion> node for the object limit,
			' SNVTs, events, trends and notifications before adding displays. The Device must be
			' constructed before those setters and AddDisplaysToDevice run on it.
			Dim doc As New XmlDocument
			Dim oNotificationTag, oEventsConfig, oTrendsConfig As XmlNode
			Dim oFWVersionConfig As XmlNode
			' Numeric values that are absent from the XML stay 0 and string values stay Nothing,
			' and those defaults reach the Device unchanged.
			Dim devAppDimension, devRamDimension, devBackupDimension As Int32
			Dim oFWDimension As JALBERIO.FX.Common.FwDimension
			Dim sDLLName, sFamilyID As String
			Dim nMaxNV, nMaxCP, nMaxSlaves As Int16
			Dim oHWPorts As HWPorts
			Dim oNode As XmlNode
			Dim Els As XmlElement
			Dim oChannelEl As XmlElement
			Dim oIcon As System.Drawing.Icon
			Dim lonMaxNumCP, lonMaxNumNV As Int16
            Dim sDeviceCategory As String = Nothing
            Dim sDeviceDescription As String = Nothing

			' One port collection is shared by every channel section, so ports from AI, AO, DI and
			' DO elements are appended in document order.
			oHWPorts = New HWPorts
            Dim sDevicePath As String = Path.Combine(Me.msPath, DeviceName)
            Dim sConfigFile As String = Path.Combine(sDevicePath, DeviceName & ".xml")
            Dim devMaxNumObjects As Int16
            Dim icoDirPath As String = Path.Combine(sDevicePath, DeviceName + ".ico")
            ' The icon is loaded from <DeviceName>.ico before the XML. A missing or unreadable
            ' icon file makes the constructor throw, and then no XML is read.
            oIcon = New System.Drawing.Icon(icoDirPath)

            ' Clearing the resolver stops Load from fetching external DTDs or entities referenced
            ' by the file, so all data must be inside the file itself.
            doc.XmlResolver = Nothing
            doc.Load(sConfigFile)

            Els = doc.DocumentElement
            ' Only direct children of the root are examined. Comments and other non-element nodes
            ' are skipped, and unknown element names fall through the Select Case untouched.
            For Each oNode In Els.ChildNodes
                If oNode.NodeType = XmlNodeType.Element Then
                    Select Case oNode.Name
                        Case XML_ELEM_DEV_DLL_NAME
                            ' FirstChild is expected to be the text node. An empty element leaves
                            ' FirstChild as Nothing, and reading Value then throws.
                            sDLLName = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_FAMILY_ID
                            sFamilyID = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_CATEGORY
                            sDeviceCategory = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_DESCRIPTION
                            sDeviceDescription = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_APP_DIMENSION
                            ' The text is converted implicitly to the target integer type, so
                            ' "65536" gives 65536 for an Int32 field. Non-numeric text throws, and
                            ' so do values outside Int16 range for the Int16 fields.
                            devAppDimension = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_RAM_DIMENSION
                            devRamDimension = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_BACKUP_DIMENSION
                            devBackupDimension = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_LON_MAX_NUM_NV
                            lonMaxNumNV = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_LON_MAX_NUM_CP
                            lonMaxNumCP = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_MAX_NUM_NV
                            nMaxNV = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_MAX_NUM_CP
                            nMaxCP = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_MAX_SLAVES
                            nMaxSlaves = oNode.FirstChild.Value
                        Case XML_ELEM_DEV_AI_CHANNEL
                            ' A channel section may appear more than once; every occurrence adds
                            ' its ports to the same collection.
                            oChannelEl = DirectCast(oNode, XmlElement)
                            Me.pBuildPorts(oHWPorts, oChannelEl, eChannelType.Analog, eDirection.Input)
                        Case XML_ELEM_DEV_AO_CHANNEL
                            oChannelEl = DirectCast(oNode, XmlElement)
                            Me.pBuildPorts(oHWPorts, oChannelEl, eChannelType.Analog, eDirection.Output)
                        Case XML_ELEM_DEV_DI_CHANNEL
                            oChannelEl = DirectCast(oNode, XmlElement)
                            Me.pBuildPorts(oHWPorts, oChannelEl, eChannelType.Digital, eDirection.Input)
                        Case XML_ELEM_DEV_DO_CHANNEL
                            oChannelEl = DirectCast(oNode, XmlElement)
                            Me.pBuildPorts(oHWPorts, oChannelEl, eChannelType.Digital, eDirection.Output)
                    End Select
                End If
            Next
            'Create the Dimension object
            oFWDimension = New JALBERIO.FX.Common.FwDimension(devAppDimension, devRamDimension, devBackupDimension)

            ' The version string becomes an XPath step, so it must match the name of a child
            ' element of FWVersion. If no such element exists, SelectSingleNode returns Nothing
            ' and the member accesses that follow throw.
            oFWVersionConfig = Els.SelectSingleNode("FWVersion/" & FWVersion)

            ' The MaxNumObjects text is converted to Int16, so a firmware node without
            ' Objects/MaxNumObjects, or with an empty one, throws here.
            devMaxNumObjects = oFWVersionConfig.SelectSingleNode(XML_ELEM_DEV_MAX_NUM_OBJECTS).FirstChild.Value

            Dim oDevice As New Device(DeviceName, FWVersion, sDeviceCategory, oFWDimension, oIcon, sDeviceDescription, sFamilyID, devMaxNumObjects, oHWPorts, nMaxNV, nMaxCP)

            oFWVersionConfig = Els.SelectSingleNode(XML_ELEM_DEV_FW_VERSION & "/" & FWVersion)

            ' EventsConfig and TrendsConfig are optional in the lookup; when absent, Nothing is
            ' passed on to SetEventSettings and SetTrendSettings.
            oEventsConfig = oFWVersionConfig.SelectSingleNode(XML_ELEM_EVENTS_CONFIG)

            oTrendsConfig = oFWVersionConfig.SelectSingleNode(XML_ELEM_TRENDS_CONFIG)

            'set supported SNVTs
            oDevice.SetSupportedSNVTs(oFWVersionConfig.SelectSingleNode(XML_ELEM_DEV_SUPP_SNVT).FirstChild.Value)

            ' Notification tags sit under Treatments in the firmware node and are likewise passed
            ' on even when Nothing.
            oNotificationTag = oFWVersionConfig.SelectSingleNode(XML_ELEM_TREATMENTS & "/" & XML_ELEM_NOTIFICATIONTAG)

            oDevice.SetEventSettings(oEventsConfig)
            oDevice.SetTrendSettings(oTrendsConfig)
            oDevice.SetNotificationSettings(oNotificationTag)

            'add displays and widgets
            Me.AddDisplaysToDevice(oFWVersionConfig, oDevice)

            Return oDevice
        End Function

		Public Function BuildTemplate(ByVal DeviceName As String) As DeviceTemplate

			' Reads only the version names. Every element child of every FWVersion element under
			' the root contributes its element name in document order, so a file with versions V1
			' and V2 yields a template listing V1 then V2.
			Dim doc As New XmlDocument
			Dim oFWVersionNode As XmlNode
			Dim sFWVersions As New ArrayList
			Dim Els As XmlElement

            Dim sDevicePath As String = Path.Combine(Me.msPath, DeviceName)
            Dim sConfigFile As String = Path.Combine(sDevicePath, DeviceName & ".xml")

            doc.XmlResolver = Nothing
            doc.Load(sConfigFile)

			Els = doc.DocumentElement
			For Each oFWVersionNode In Els.ChildNodes
				If oFWVersionNode.NodeType = XmlNodeType.Element Then
					Select Case oFWVersionNode.Name
						Case XML_ELEM_DEV_FW_VERSION
							For Each oFWVer As XmlNode In oFWVersionNode.ChildNodes
								If oFWVer.NodeType = XmlNodeType.Element Then sFWVersions.Add(oFWVer.Name)
							Next
					End Select
				End If
			Next
            ' The description slot receives a single space rather than any text from the file.
            Return New DeviceTemplate(DeviceName, " ", sFWVersions)
		End Function

		Public Overloads Function BuildSignals(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String, ByVal dir As eDirection) As Signals.SignalTypes

			' Builds the signal types for one direction. It starts with the digital type built
			' from the Off/On states, then adds one type per element child of AISetup (for Input)
			' or AOSetup (for any other direction), named after that element.
			Dim doc As New XmlDocument
            Dim oNode As XmlNode
            Dim Els As XmlElement
            Dim oSig As JALBERIO.Common.Signals.SignalType
            Dim oSigTypes As Signals.SignalTypes
            Dim bID As Byte
            Dim oStates As States

            Dim sDevicePath As String = Path.Combine(Me.msPath, deviceName)
            Dim sConfigFile As String = Path.Combine(sDevicePath, deviceName & ".xml")
            Dim ioSetupNode As String

            doc.XmlResolver = Nothing
            doc.Load(sConfigFile)

            Els = doc.DocumentElement
            oSigTypes = New Signals.SignalTypes
            oStates = Me.pBuildStatesForDigital()

            oSig = typeBuilder.BuildSignal(oStates)
            oSigTypes.Add(oSig)

            If (dir = eDirection.Input) Then
                ioSetupNode = XML_ELEM_DEV_AI_SETUP
            Else
                ioSetupNode = XML_ELEM_DEV_AO_SETUP
            End If
            ' The setup section for the direction must exist under the root; otherwise oNode is
            ' Nothing and the loop throws.
            oNode = Els.SelectSingleNode(ioSetupNode)

            For Each anode As XmlNode In oNode.ChildNodes

                If TypeOf anode Is XmlElement Then
                    ' Each setup element must hold text convertible to Byte (0 to 255). Empty
                    ' elements or larger numbers throw before the signal is built.
                    bID = anode.FirstChild.Value
                    oSig = typeBuilder.BuildSignal(anode.Name)
                    oSigTypes.Add(oSig)

                End If

            Next

            Return oSigTypes

        End Function


        ''' <summary>
        ''' Combines both directions. The digital type comes first, then the AISetup entries, then
        ''' the AOSetup entries, and either section may be missing without error.
        ''' </summary>
        Public Overrides Function BuildSignals(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String) As Signals.SignalTypes

            Dim doc As New XmlDocument
            Dim oInputSignalsNode As XmlNode
            Dim oOutputSignalsNode As XmlNode
            Dim Els As XmlElement
            Dim oSig As JALBERIO.Common.Signals.SignalType
            Dim oSigTypes As Signals.SignalTypes
            Dim bID As Byte
            Dim oStates As States

            Dim sDevicePath As String = Path.Combine(Me.msPath, deviceName)
            Dim sConfigFile As String = Path.Combine(sDevicePath, deviceName & ".xml")

            doc.XmlResolver = Nothing
            doc.Load(sConfigFile)

            Els = doc.DocumentElement
            oSigTypes = New Signals.SignalTypes
            oStates = Me.pBuildStatesForDigital()

            oSig = typeBuilder.BuildSignal(oStates)
            oSigTypes.Add(oSig)

            oInputSignalsNode = Els.SelectSingleNode(XML_ELEM_DEV_AI_SETUP)
            If oInputSignalsNode IsNot Nothing Then
                For Each anode As XmlNode In oInputSignalsNode.ChildNodes

                    If TypeOf anode Is XmlElement Then
                        ' Same Byte conversion rule as in the directional overload: text outside 0
                        ' to 255, or an empty element, throws.
                        bID = anode.FirstChild.Value
                        oSig = typeBuilder.BuildSignal(anode.Name)
                        oSigTypes.Add(oSig)

                    End If

                Next
            End If

            oOutputSignalsNode = Els.SelectSingleNode(XML_ELEM_DEV_AO_SETUP)
            If oOutputSignalsNode IsNot Nothing Then
                For Each anode As XmlNode In oOutputSignalsNode.ChildNodes

                    If TypeOf anode Is XmlElement Then
                        bID = anode.FirstChild.Value
                        oSig = typeBuilder.BuildSignal(anode.Name)
                        oSigTypes.Add(oSig)

                    End If

                Next
            End If

            Return oSigTypes

        End Function

        ''' <summary>
        ''' Returns one enum type per configured section, in the fixed order of the calls below
        ''' rather than document order. Sections missing from the root add nothing, so a file
        ''' without AIFanSetup yields at most eight entries.
        ''' </summary>
        Public Overrides Function BuildHwEnumTypes(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String) As VariableTypes

            Dim doc As New XmlDocument

            Dim sDevicePath As String = Path.Combine(Me.msPath, deviceName)
            Dim sConfigFile As String = Path.Combine(sDevicePath, deviceName & ".xml")

            doc.XmlResolver = Nothing
            doc.Load(sConfigFile)
            Dim rootEl As XmlElement = doc.DocumentElement
            Dim result As New VariableTypes

            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_AI_CHANNEL, rootEl, typeBuilder)
            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_AI_SETUP, rootEl, typeBuilder)
            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_SUPP_REFRIGERANT, rootEl, typeBuilder)
            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_AI_FAN_SETUP, rootEl, typeBuilder)
            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_AO_CHANNEL, rootEl, typeBuilder)
            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_AO_SETUP, rootEl, typeBuilder)
            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_DI_CHANNEL, rootEl, typeBuilder)
            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_DO_CHANNEL, rootEl, typeBuilder)
            Me.pBuildHwEnumTypes(result, XML_ELEM_DEV_DI_LED_COLORS, rootEl, typeBuilder)

            Return result

        End Function

        ''' <summary>
        ''' Reads FWVersion/&lt;fwVersion&gt;/Treatments/Services and turns each non-comment child
        ''' into a service object chosen by its element name. It returns Nothing, not an empty
        ''' collection, when the Services element is absent, and withGlobalKey is handed through to
        ''' ParameterBuilder.BuildParameters.
        ''' </summary>
        Protected Function pBuildServices(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String, ByVal fwVersion As String, ByVal withGlobalKey As Boolean) As Services.Services

            Dim doc As New XmlDocument
            Dim oParameterBuilder As JALBERIO.FX.Common.ParameterBuilder
            Dim oParameters As IParameters
            Dim Els As XmlElement
            Dim oService As Service = Nothing

            Dim sDevicePath As String = Path.Combine(Me.msPath, deviceName)
            Dim sConfigFile As String = Path.Combine(sDevicePath, deviceName & ".xml")

            doc.XmlResolver = Nothing
            doc.Load(sConfigFile)

            Els = doc.DocumentElement
            ' Format joins the parts into, for example, "FWVersion/V1/Treatments/Services" for
            ' fwVersion "V1".
            Dim oServicesNode As XmlNode = Els.SelectSingleNode(String.Format("{0}{1}{2}{3}{4}{5}{6}", XML_ELEM_DEV_FW_VERSION, "/", fwVersion, "/", XML_ELEM_TREATMENTS, "/", XML_ELEM_SERVICES))

            Dim oServices As Services.Services = Nothing
            Dim sName As String = Nothing
            Dim bHasDestination As Boolean
            Dim nPriority As Int16
            Dim sMessage As String = Nothing

            oParameters = Nothing

            If Not oServicesNode Is Nothing Then
                oServices = New Services.Services

                For Each oNode As XmlNode In oServicesNode
                    ' The object, parameters and message are reset for each service, so an entry
                    ' without Parameters or DefaultMessage gets Nothing for them.
                    oService = Nothing
                    oParameters = Nothing
                    sMessage = Nothing

                    If oNode.NodeType <> XmlNodeType.Comment Then 'pass the comment
                        For Each oServiceElem As XmlNode In oNode.ChildNodes
                            Select Case oServiceElem.Name
                                Case XML_ELEM_TREATS_NAME
                                    sName = oServiceElem.FirstChild.Value
                                Case XML_ELEM_TREATS_HAS_DESTINATIONS
                                    ' The HasDestinations text converts implicitly to Boolean, so
                                    ' "True" or "False" (or a number, where nonzero is True) is
                                    ' expected. DefaultPriority must fit in Int16.
                                    bHasDestination = oServiceElem.FirstChild.Value
                                Case XML_ELEM_TREATS_DEFAULT_PRIORITY
                                    nPriority = oServiceElem.FirstChild.Value
                                Case XML_ELEM_TREATS_DEFAULT_MESSAGE
                                    sMessage = oServiceElem.FirstChild.Value
                                Case XML_ELEM_PARAMETERS
                                    oParameterBuilder = New JALBERIO.FX.Common.ParameterBuilder()
                                    oParameters = oParameterBuilder.BuildParameters(oServiceElem, withGlobalKey)
                            End Select
                        Next

                        ' The element name picks the concrete class, and all five classes receive
                        ' the same constructor arguments.
                        Select Case oNode.Name
                            Case SMS_SERVICE_ID
                                oService = New SmsService(sName, nPriority, bHasDestination, sMessage, oParameters)
                            Case MAIL_SERVICE_ID
                                oService = New MailService(sName, nPriority, bHasDestination, sMessage, oParameters)
                            Case FAX_SERVICE_ID
                                oService = New FaxService(sName, nPriority, bHasDestination, sMessage, oParameters)
                            Case PRINTER_SERVICE_ID
                                oService = New PrintService(sName, nPriority, bHasDestination, sMessage, oParameters)
                            Case WEB_SERVICE_ID
                                oService = New WebService(sName, nPriority, bHasDestination, sMessage, oParameters)
                        End Select
                        ' Entries are added in document order of the Services children.
                        oServices.Add(oService)
                    End If
                Next
            End If

            Return oServices

        End Function

        ''' <summary>
        ''' Public entry point that builds services with withGlobalKey set to False.
        ''' </summary>
        Public Overrides Function BuildServices(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String, ByVal fwVersion As String) As Services.Services
            Return Me.pBuildServices(typeBuilder, deviceName, fwVersion, False)
        End Function

        ''' <summary>
        ''' Reads FWVersion/&lt;fwVersion&gt;/HWResources. A non-comment child named F0 becomes a
        ''' modem resource and one named F1 an RS232 resource; other children are read but dropped.
        ''' Returns Nothing when the HWResources element is absent.
        ''' </summary>
        Public Overrides Function BuildHWResources(ByVal typeBuilder As TypeBuilderEx, ByVal deviceName As String, ByVal fwVersion As String) As HWResources

            Dim doc As New XmlDocument
            Dim oHwResource As HwResource = Nothing
            Dim oParameterBuilder As JALBERIO.FX.Common.ParameterBuilder
            Dim oHWResources As HWResources = Nothing
            Dim oParameters As IParameters = Nothing
            Dim devConfigFWNode As XmlNode
            Dim Els As XmlElement
            Dim sResourceName As String = Nothing

            Dim sDevicePath As String = Path.Combine(Me.msPath, deviceName)
            Dim sConfigFile As String = Path.Combine(sDevicePath, deviceName & ".xml")

            doc.XmlResolver = Nothing
            doc.Load(sConfigFile)

            Els = doc.DocumentElement
            devConfigFWNode = Els.SelectSingleNode(String.Format("{0}{1}{2}{3}{4}", XML_ELEM_DEV_FW_VERSION, "/", fwVersion, "/", XML_ELEM_HW_RESOURCES))

            If Not devConfigFWNode Is Nothing Then
                oHWResources = New HWResources

                For Each oNode As XmlNode In devConfigFWNode
                    oHwResource = Nothing
                    oParameters = Nothing
                    sResourceName = Nothing
                    If oNode.NodeType <> XmlNodeType.Comment Then 'pass the comment
                        For Each oResourceElem As XmlNode In oNode.ChildNodes
                            Select Case oResourceElem.Name
                                Case XML_ELEM_HW_RESOURCES_NAME
                                    sResourceName = oResourceElem.FirstChild.Value
                                Case XML_ELEM_PARAMETERS
                                    oParameterBuilder = New JALBERIO.FX.Common.ParameterBuilder()
                                    ' Resources use the one-argument BuildParameters overload,
                                    ' while services pass withGlobalKey.
                                    oParameters = oParameterBuilder.BuildParameters(oResourceElem)
                            End Select
                        Next

                        Select Case oNode.Name
                            Case MODEM_HW_RESOURCE_ID
                                oHwResource = New ModemResource(sResourceName, oParameters)
                            Case RS232_HW_RESOURCE_ID
                                oHwResource = New RS232Resource(sResourceName, oParameters)
                        End Select
                        ' Only recognised resource IDs are added, so the collection may be empty
                        ' but never holds Nothing.
                        If oHwResource IsNot Nothing Then oHWResources.Add(oHwResource)
                    End If
                Next
            End If

            Return oHWResources

        End Function


        ''' <summary>
        ''' Applies values from an XML element onto services built earlier. For each F2, F3, F4 or
        ''' F6 child it finds the existing service by eServiceType and replaces DefaultMessage with
        ''' the child's InnerText when a DefaultMessage element is present. It then passes the
        ''' existing Parameters object, with the Parameters element, to UpdateParameters. The
        ''' collection must already hold an entry for each type named in the XML.
        ''' </summary>
        Public Overrides Sub UpdateServices(ByVal services As Services.Services, ByVal serviceEl As XmlElement, ByVal typeBuilder As TypeBuilderEx)

            Dim oParameters As IParameters
            Dim oParametersEl As XmlNode

            Dim oParamBuilder As New JALBERIO.FX.Common.ParameterBuilder()
            Dim serviceType As eServiceType
            Dim oMessageEl As XmlNode

            For Each oNode As XmlNode In serviceEl.ChildNodes
                If oNode.NodeType <> XmlNodeType.Comment AndAlso _
                   (oNode.Name = FAX_SERVICE_ID OrElse oNode.Name = MAIL_SERVICE_ID OrElse oNode.Name = SMS_SERVICE_ID OrElse oNode.Name = PRINTER_SERVICE_ID) Then

                    ' F2 maps to Fax, F3 to Email, F4 to Sms and F6 to Printer; the indexer then
                    ' looks the service up by that type.
                    serviceType = Me.pGetServiceType(oNode.Name)
                    oMessageEl = oNode.SelectSingleNode(XML_ELEM_TREATS_DEFAULT_MESSAGE)
                    If Not oMessageEl Is Nothing Then
                        services(serviceType).DefaultMessage = oMessageEl.InnerText
                    End If

                    oParameters = services(serviceType).Parameters
                    oParametersEl = oNode.SelectSingleNode(XML_ELEM_PARAMETERS)
                    If oParametersEl IsNot Nothing Then
                        ' Without a Parameters child, the service's parameters are left as they
                        ' are.
                        oParamBuilder.UpdateParameters(oParameters, oParametersEl)
                    End If

                End If
            Next

        End Sub


        ''' <summary>
        ''' Counterpart for hardware resources. F0 and F1 children are matched to
        ''' eResourceType.Modem and RS232, and the existing resource's Parameters are updated from
        ''' the child's Parameters element. The resources collection must already contain each type
        ''' named in the XML.
        ''' </summary>
        Public Overrides Sub UpdateResources(ByVal resources As HWResources, ByVal serviceEl As XmlElement, ByVal typeBuilder As TypeBuilderEx)

            Dim oParameters As IParameters
            Dim oParametersEl As XmlNode
            Dim oParamBuilder As New JALBERIO.FX.Common.ParameterBuilder()
            Dim deviceResourceType As eResourceType

            For Each oNode As XmlNode In serviceEl.ChildNodes
                If oNode.NodeType <> XmlNodeType.Comment AndAlso (oNode.Name = MODEM_HW_RESOURCE_ID OrElse oNode.Name = RS232_HW_RESOURCE_ID) Then

                    deviceResourceType = Me.pGetResourcesType(oNode.Name)
                    oParameters = resources(deviceResourceType).Parameters
                    oParametersEl = oNode.SelectSingleNode(XML_ELEM_PARAMETERS)
                    oParamBuilder.UpdateParameters(oParameters, oParametersEl)

                End If
            Next

        End Sub


        ''' <summary>
        ''' Get the different ports group HW IOs from HardwareClasses part from an xml file
        ''' </summary>
        Protected Sub pBuildPorts(ByVal oHWPorts As HWPorts, ByVal oPortEl As XmlElement, ByVal ePortType As eChannelType, ByVal eDirection As eDirection)

            ' Turns each element child of a channel section into one HWPort. The element name
            ' becomes the port name, its text gives the channel count and signal type IDs, and the
            ' PinNumber attribute, if present, gives the pin.
            Dim sChannelNodeVal, channelName As String
            Dim nNumChannel As Int16
            Dim nPinNumber As Int16
            Dim arrSignalTypeIDs As List(Of String)
            Dim oPort As HWPort

            For Each oChannelNode As XmlNode In oPortEl.ChildNodes
                If oChannelNode.NodeType = XmlNodeType.Element Then
                    ' The pin is reset to 0 for each channel, so elements without PinNumber do not
                    ' inherit the previous channel's pin.
                    nPinNumber = 0
                    channelName = oChannelNode.Name
                    ' Text "2:V;mA" gives nNumChannel 2 and IDs "V" and "mA", while text "4" gives
                    ' 4 and an empty list.
                    sChannelNodeVal = oChannelNode.FirstChild.Value
                    'Get the number of channel
                    nNumChannel = Me.pGetNumChannel(sChannelNodeVal)
                    'Get the num of signal defined for this channel
                    arrSignalTypeIDs = Me.pGetSignalTypeIDs(sChannelNodeVal)

                    For Each channelAttr As XmlAttribute In oChannelNode.Attributes
                        Select Case channelAttr.Name
                            Case XML_ATT_DEV_USER_NAME
                            Case XML_ATT_DEV_PIN_NUMBER
                                ' Only PinNumber affects the port. Its text converts to Int16, and
                                ' non-numeric values throw.
                                nPinNumber = channelAttr.Value
                        End Select
                    Next

                    oPort = New HWPort(channelName, eDirection, nNumChannel, nPinNumber, ePortType, arrSignalTypeIDs)
                    oHWPorts.Add(oPort)
                End If
            Next
        End Sub

#Region " Private Method "

		''' <summary>
		''' Takes the part after the first ':' and splits it on ';'. For "3:A;B", pGetChannelLen
		''' returns 2, so Right keeps the last 3 characters "A;B" and the list holds A and B. With
		''' no ':' or nothing after it, the remainder is empty and an empty list is returned; a
		''' doubled ';' produces an empty ID.
		''' </summary>
		Private Function pGetSignalTypeIDs(ByVal sChannelValue As String) As List(Of String)
			Dim Ids As New List(Of String)
			Dim sSignalTypeIDs As String = Right(sChannelValue, sChannelValue.Length - Me.pGetChannelLen(sChannelValue))
			If sSignalTypeIDs.Length > 0 Then
				For Each sSigID As String In sSignalTypeIDs.Split(SIGNAL_TYPE_DELIM)
					Ids.Add(sSigID)
				Next
			End If
			Return Ids
		End Function

        Private Function pGetNumChannel(ByVal sChannelValue As String) As Short

            ' Returns the part before the first ':', converted to Short, so "12:X" gives 12. A ':'
            ' at index 0 is treated like no ':' at all, so the whole string is converted, which
            ' throws for non-numeric text.
            Dim iNum As Integer = sChannelValue.IndexOf(NUM_CHANNEL_DELIM)
            If iNum > 0 Then
                Return LSet(sChannelValue, iNum)
            End If
            Return sChannelValue
        End Function

        ''' <summary>
        ''' Number of leading characters taken by the count plus the ':', for example 2 for "3:A"
        ''' and 3 for "12:X". Without a ':' (or with one at index 0) it returns the whole length,
        ''' which leaves no signal IDs.
        ''' </summary>
        Private Function pGetChannelLen(ByVal sChannelValue As String) As Integer
            If sChannelValue.IndexOf(NUM_CHANNEL_DELIM) > 0 Then
                Return sChannelValue.IndexOf(NUM_CHANNEL_DELIM) + NUM_CHANNEL_DELIM.Length
            End If
            Return sChannelValue.Length
        End Function

        ''' <summary>
        ''' Finds the first element with the given name directly under the root. If one exists, the
        ''' type builder builds one enum type from it, tagged with the kind from pGetHwEnumType.
        ''' </summary>
        Private Sub pBuildHwEnumTypes(ByVal varTypes As VariableTypes, ByVal hwEnumType As String, ByVal rootNode As XmlNode, ByVal typeBuilder As TypeBuilderEx)
            Dim currentNode As XmlNode = rootNode.SelectSingleNode(hwEnumType)
            If currentNode IsNot Nothing Then
                Dim eType As eHwEnumType = Me.pGetHwEnumType(hwEnumType)
                Dim typeEnum As EnumType = typeBuilder.BuildHwAttribute(currentNode, eType)
                varTypes.Add(typeEnum)
            End If
        End Sub

        ''' <summary>
        ''' Maps each section name to its enum kind; the names arrive as the same constants passed
        ''' from BuildHwEnumTypes.
        ''' </summary>
        Private Function pGetHwEnumType(ByVal hwEnumType As String) As eHwEnumType
            Select Case hwEnumType
                Case XML_ELEM_DEV_AI_CHANNEL
                    Return eHwEnumType.eAIChannel
                Case XML_ELEM_DEV_AI_SETUP
                    Return eHwEnumType.eAISetup
                Case XML_ELEM_DEV_AI_FAN_SETUP
                    Return eHwEnumType.eAIFanSetup
                Case XML_ELEM_DEV_AO_CHANNEL
                    Return eHwEnumType.eAOChannel
                Case XML_ELEM_DEV_AO_SETUP
                    Return eHwEnumType.eAOSetup
                Case XML_ELEM_DEV_DI_CHANNEL
                    Return eHwEnumType.eDIChannel
                Case XML_ELEM_DEV_DO_CHANNEL
                    Return eHwEnumType.eDOChannel
                Case XML_ELEM_DEV_SUPP_REFRIGERANT
                    Return eHwEnumType.eRefrigerant
                Case XML_ELEM_DEV_DI_LED_COLORS
                    Return eHwEnumType.DI_LED_COLORS
            End Select
        End Function

		''' <summary>
		''' Always two states, in the order Off then On. Both BuildSignals methods start their lists
		''' with the digital type built from them.
		''' </summary>
		Private Function pBuildStatesForDigital() As States

			Dim oState As State
			Dim oStates As New States

			oState = New State(DIGITAL_OFF, eDigitalState.DigitalOff)
			oStates.Add(oState)

			oState = New State(DIGITAL_ON, eDigitalState.DigitalOn)
			oStates.Add(oState)

			Return oStates
		End Function


        ''' <summary>
        ''' Translates a service element name into the key used by the Services indexer in
        ''' UpdateServices.
        ''' </summary>
        Private Function pGetServiceType(ByVal serviceID As String) As eServiceType
            Select Case serviceID
                Case FAX_SERVICE_ID
                    Return eServiceType.Fax
                Case MAIL_SERVICE_ID
                    Return eServiceType.Email
                Case SMS_SERVICE_ID
                    Return eServiceType.Sms
                Case WEB_SERVICE_ID
                    Return eServiceType.Web
                Case PRINTER_SERVICE_ID
                    Return eServiceType.Printer
            End Select
        End Function

        ''' <summary>
        ''' Translates F0 and F1 into the key used by the HWResources indexer in UpdateResources.
        ''' </summary>
        Private Function pGetResourcesType(ByVal ResourceID As String) As eResourceType
            Select Case ResourceID
                Case MODEM_HW_RESOURCE_ID
                    Return eResourceType.Modem
                Case RS232_HW_RESOURCE_ID
                    Return eResourceType.RS232
            End Select
        End Function

#End Region

	End Class
End Namespace
