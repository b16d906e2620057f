' Builds a MasterDevice from a per-device folder under the builder's base path, reading an XML
' description and an icon named after the device. Build first scans the root element's children
' once, collecting scalar settings into locals. During that scan it feeds each I/O channel element
' to the inherited pBuildPorts, which fills one shared HWPorts collection. It then picks the
' requested firmware-version subtree and constructs the device from the gathered values. Only
' afterwards does it apply the firmware-specific SNVT list, event and trend settings and displays,
' since those calls need the device instance.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.IO
Imports System.Drawing
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.FX.Common

Namespace JALBERIO.FX.Devices
    Public Class XMLMasterDeviceBuilder
        Inherits XmlDeviceBuilder
        ''' <summary>
        ''' Element names for the four optional limits that Build initialises to -1.
        ''' </summary>
        Protected Const XML_ELEM_DEV_MAX_NUM_DISTRIBUTED_NV = "MaxNumDistributedNV"
        Protected Const XML_ELEM_DEV_MAX_NUM_DISTRIBUTED_CP = "MaxNumDistributedCP"
        Protected Const XML_ELEM_DEV_MAX_NUM_STRUCT_VARIABLES = "MaxNumStructVariables"
        Protected Const XML_ELEM_DEV_MAX_NUM_ARRAY_VARIABLES = "MaxNumArrayVariables"

        Public Sub New(ByVal Path As String)
            MyBase.New(Path)
        End Sub
        Public Overrides Function Build(ByVal DeviceName As String, ByVal FWVersion As String) As Common.DeviceInterface.Device
            Dim xmlDoc As New XmlDocument
            Dim xmlFWNode As XmlNode
            Dim devFWDimension As FWDimension
            Dim newDevice As MasterDevice
            Dim xmlConfigNode As XmlNode
            Dim devHWPorts As New HWPorts
            Dim deviceIcon As Icon
            Dim xmlDevSpecNode As XmlNode
            Dim xmlRootElement As XmlElement, xmlChannelElement As XmlElement
            Dim textToCompare As String
            Dim LocalizedDescription As String = Nothing, LocalizedCategoryDescription As String = Nothing, FamilyID As String = Nothing
            Dim AreaDimension As Integer, RamDimension As Integer, NVRamDimension As Integer
            Dim dllFileName As String
            ' These four start at -1, so a device file without the element passes -1 to
            ' MasterDevice. The other numeric settings default to 0 and the strings to Nothing.
            Dim MaxNumDistributedCP As Short = -1, MaxNumDistributedNV As Short = -1, MaxNumStructVariables As Short = -1, MaxNumArrayVariables As Short = -1
            Dim deviceFolder As String
            Dim deviceXMLFile As String, deviceIcoFile As String
            Dim MaxCpNum As Short, MaxSlaveNum As Short, NvNum As Short, CpNum As Short, MaxNumNV As Short, MaxNumCP As Short

            ' Example: with msPath "Devices" and DeviceName "M1", Build reads Devices\M1\M1.xml
            ' and Devices\M1\M1.ico on Windows.
            deviceFolder = Path.Combine(msPath, DeviceName)
            deviceXMLFile = Path.Combine(deviceFolder, DeviceName & ".xml")
            deviceIcoFile = Path.Combine(deviceFolder, DeviceName & ".ico")
            ' The icon is loaded before the XML, so a missing or unreadable .ico file makes Build
            ' throw before any parsing.
            deviceIcon = New Icon(deviceIcoFile)

            ' Clearing the resolver stops Load from fetching external DTDs or entities that the
            ' file references.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(deviceXMLFile)

            xmlRootElement = xmlDoc.DocumentElement

            For Each devProperty As XmlNode In xmlRootElement.ChildNodes
                ' Only element children are matched, so comments and whitespace are skipped, and
                ' element names not listed below are ignored.
                If devProperty.NodeType = XmlNodeType.Element Then
                    textToCompare = devProperty.Name
                    If textToCompare = XML_ELEM_DEV_DLL_NAME Then
                        ' Every branch reads the element's first child value, so an empty element
                        ' has no first child and the access throws. Numeric branches also throw
                        ' when the text is not a number or does not fit the type, e.g. "40000" for
                        ' a Short.
                        dllFileName = devProperty.FirstChild.Value
                    ElseIf textToCompare = XML_ELEM_DEV_FAMILY_ID Then
                        FamilyID = devProperty.FirstChild.Value
                    ElseIf textToCompare = XML_ELEM_DEV_CATEGORY Then
                        LocalizedCategoryDescription = devProperty.FirstChild.Value
                    ElseIf textToCompare = XML_ELEM_DEV_DESCRIPTION Then
                        LocalizedDescription = devProperty.FirstChild.Value
                    ElseIf textToCompare = XML_ELEM_DEV_APP_DIMENSION Then
                        AreaDimension = CType(devProperty.FirstChild.Value, Integer)
                    ElseIf textToCompare = XML_ELEM_DEV_RAM_DIMENSION Then
                        RamDimension = CType(devProperty.FirstChild.Value, Integer)
                    ElseIf textToCompare = XML_ELEM_DEV_BACKUP_DIMENSION Then
                        NVRamDimension = CType(devProperty.FirstChild.Value, Integer)

                    ElseIf textToCompare = XML_ELEM_DEV_LON_MAX_NUM_NV Then
                        NvNum = CType(devProperty.FirstChild.Value, Short)
                    ElseIf textToCompare = XML_ELEM_DEV_LON_MAX_NUM_CP Then
                        CpNum = CType(devProperty.FirstChild.Value, Short)

                    ElseIf textToCompare = XML_ELEM_DEV_MAX_NUM_NV Then
                        MaxNumNV = CType(devProperty.FirstChild.Value, Short)
                    ElseIf textToCompare = XML_ELEM_DEV_MAX_NUM_CP Then
                        MaxNumCP = CType(devProperty.FirstChild.Value, Short)
                    ElseIf textToCompare = XML_ELEM_DEV_MAX_NUM_DISTRIBUTED_NV Then
                        MaxNumDistributedNV = CType(devProperty.FirstChild.Value, Short)
                    ElseIf textToCompare = XML_ELEM_DEV_MAX_NUM_DISTRIBUTED_CP Then
                        MaxNumDistributedCP = CType(devProperty.FirstChild.Value, Short)
                    ElseIf textToCompare = XML_ELEM_DEV_MAX_NUM_ARRAY_VARIABLES Then
                        MaxNumArrayVariables = CType(devProperty.FirstChild.Value, Short)
                    ElseIf textToCompare = XML_ELEM_DEV_MAX_NUM_STRUCT_VARIABLES Then
                        MaxNumStructVariables = CType(devProperty.FirstChild.Value, Short)
                    ElseIf textToCompare = XML_ELEM_DEV_MAX_SLAVES Then
                        MaxSlaveNum = CType(devProperty.FirstChild.Value, Short)

                    ElseIf textToCompare = XML_ELEM_DEV_AI_CHANNEL Then
                        ' Channel elements accumulate: each occurrence adds ports to devHWPorts,
                        ' whereas a repeated scalar element simply overwrites the earlier value.
                        xmlChannelElement = CType(devProperty, XmlElement)
                        Me.pBuildPorts(devHWPorts, xmlChannelElement, ePortType.Analog, eDirection.Input)
                    ElseIf textToCompare = XML_ELEM_DEV_AO_CHANNEL Then
                        xmlChannelElement = CType(devProperty, XmlElement)
                        Me.pBuildPorts(devHWPorts, xmlChannelElement, ePortType.Analog, eDirection.Output)
                    ElseIf textToCompare = XML_ELEM_DEV_DI_CHANNEL Then
                        xmlChannelElement = CType(devProperty, XmlElement)
                        Me.pBuildPorts(devHWPorts, xmlChannelElement, ePortType.Digital, eDirection.Input)
                    ElseIf textToCompare = XML_ELEM_DEV_DO_CHANNEL Then
                        xmlChannelElement = CType(devProperty, XmlElement)
                        Me.pBuildPorts(devHWPorts, xmlChannelElement, ePortType.Digital, eDirection.Output)
                    End If
                End If
            Next

            devFWDimension = New FWDimension(AreaDimension, RamDimension, NVRamDimension)

            ' Selects the child of FWVersion named after the requested version, e.g. "V2" picks
            ' FWVersion/V2. An unknown version yields Nothing, and the next line then throws.
            xmlFWNode = xmlRootElement.SelectSingleNode("FWVersion/" & FWVersion)

            MaxCpNum = CType(xmlFWNode.SelectSingleNode(XML_ELEM_DEV_MAX_NUM_OBJECTS).FirstChild.Value, Short)

            ' The device is created only after the scan, because its constructor needs every
            ' collected limit and the completed port set.
            newDevice = New MasterDevice(DeviceName, FWVersion, deviceIcon, LocalizedCategoryDescription, LocalizedDescription, FamilyID, devFWDimension, MaxCpNum, MaxNumNV, MaxNumCP, MaxNumDistributedNV, MaxNumDistributedCP, MaxNumStructVariables, MaxNumArrayVariables, devHWPorts)

            ' The firmware node is looked up again through the XML_ELEM_DEV_FW_VERSION constant
            ' and supplies the remaining per-version settings.
            xmlFWNode = xmlRootElement.SelectSingleNode(String.Format("{0}{1}{2}", XML_ELEM_DEV_FW_VERSION, "/", FWVersion))
            xmlConfigNode = xmlFWNode.SelectSingleNode(XML_ELEM_EVENTS_CONFIG)
            xmlDevSpecNode = xmlFWNode.SelectSingleNode(XML_ELEM_TRENDS_CONFIG)
            newDevice.SetSupportedSNVTs(xmlFWNode.SelectSingleNode(XML_ELEM_DEV_SUPP_SNVT).FirstChild.Value)
            ' CType of a missing node yields Nothing, which is passed on unchanged to the event
            ' and trend setters.
            newDevice.SetEventSettings(CType(xmlConfigNode, XmlElement))
            newDevice.SetTrendSettings(CType(xmlDevSpecNode, XmlElement))

            ' Displays are attached last, from the same firmware node, through the inherited
            ' AddDisplaysToDevice.
            Me.AddDisplaysToDevice(xmlFWNode, newDevice)

            Return newDevice
        End Function
    End Class
End Namespace
