Imports System.IO
Imports System.Linq
Imports System.Xml
Imports JALBERIO.Common
Imports JALBERIO.Common.Services
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Types
Imports Xunit

''' <summary>
''' Tests XmlDeviceBuilder twice over: against the shipped device data in the Data folder next to
''' the test assembly, and against a small device file written to a temporary folder.
''' </summary>
Public Class XmlDeviceBuilderTests

    ''' <summary>
    ''' The folder comes from the assembly's location, not the working directory, so the copied Data
    ''' folder is found whichever directory the test runner starts in.
    ''' </summary>
    Private Shared Function DataFolder() As String
        Return Path.Combine(Path.GetDirectoryName(GetType(XmlDeviceBuilderTests).Assembly.Location), "Data")
    End Function

    ''' <summary>
    ''' Each call runs DBConnections.CreateInstance on the Data folder before making a new builder.
    ''' The services test reads DBConnections.GetInstance() only after calling this.
    ''' </summary>
    Private Shared Function Builder() As XmlDeviceBuilder
        Dim db As DBConnections = DBConnections.CreateInstance(DataFolder())
        Return New XmlDeviceBuilder(db.DevicesPath)
    End Function

    ''' <summary>
    ''' The VB tools read the shipped FX15 through the XML builder: ports from the channel groups,
    ''' limits, SNVTs and notification tags of the firmware version.
    ''' </summary>
    <Fact>
    Public Sub BuildReadsThePortsAndTheFirmwareVersionOfTheShippedController()
        Dim dev As Device = Builder().Build("FX15", "V2_0")

        Assert.Equal(13, dev.HWPorts.Count)
        Dim ai1 As HWPort = dev.HWPorts(0)
        ' Name, channel, pin and the comma-joined signal type IDs are compared as one array, so a
        ' failure shows all four values together.
        Assert.Equal(New Object() {"AI1", CShort(1), CShort(1), "1,3,4"},
                     New Object() {ai1.Name, ai1.NumChannel, ai1.NumPin, String.Join(",", ai1.SignalTypeIDs)})
        Assert.Equal(New Object() {"DO3", JALBERIO.Common.Items.eDirection.Output}, New Object() {dev.HWPorts.Last().Name, dev.HWPorts.Last().Direction})
        ' Boxed values must match in type as well as value. MaxNumObjects is wrapped in CShort so
        ' Short 120 meets Short 120, MaxNumNV is compared as a Short, and the trend and event
        ' limits as Integer; Integer 120 would not equal Short 120.
        Assert.Equal(New Object() {CShort(120), CShort(256), 8, 32},
                     New Object() {CShort(dev.MaxNumObjects), dev.MaxNumNV, dev.MaxNumTrends, dev.MaxNumEvents})
        Assert.True(dev.IsTypeSupported("109"))
        Assert.Equal(3, dev.DefaultNotificationTags.Count)
        Assert.Equal("V2_0", dev.LocaleDisplays(0).FWversion)
    End Sub

    ''' <summary>
    ''' Services and resources come from the firmware version; saved values then replace the
    ''' default message and parameter values of the services that exist.
    ''' </summary>
    <Fact>
    Public Sub SavedServicesUpdateTheServicesTheBuilderRead()
        Dim oBuilder As XmlDeviceBuilder = Builder()
        Dim tb As TypeBuilderEx = TypeBuilderEx.GetInstance(DBConnections.GetInstance().SNVTFile)
        Dim services As JALBERIO.FX.Devices.Services.Services = oBuilder.BuildServices(tb, "FX15", "V2_0")
        Dim resources As HWResources = oBuilder.BuildHWResources(tb, "FX15", "V2_0")

        ' The services are indexed by eServiceType, and the cast to ISMSService gives access to
        ' Location and NumberOfRetries.
        Dim sms As ISMSService = CType(services(eServiceType.Sms), ISMSService)
        Assert.Equal("Phone number", sms.Location.Name)
        Assert.Equal("ATZ", CType(resources(JALBERIO.Common.Resources.eResourceType.Modem), JALBERIO.Common.Resources.IModemResource).InitString.Value.ToString())

        Dim saved As New XmlDocument()
        ' As the assertions below show, F4 carries the SMS service's saved message and its _00
        ' parameter. F5 matches no service that was read, so its message must land nowhere, and
        ' the e-mail default stays as read.
        saved.LoadXml("<Services><F4><DefaultMessage>Boiler alarm</DefaultMessage><Parameters><_00><Value>5</Value></_00></Parameters></F4>" &
                      "<F5><DefaultMessage>ignored</DefaultMessage></F5></Services>")
        oBuilder.UpdateServices(services, saved.DocumentElement, tb)

        ' The sms reference was taken before UpdateServices, so this proves the update changes the
        ' existing service objects rather than replacing them.
        Assert.Equal("Boiler alarm", sms.DefaultMessage)
        Assert.Equal("5", sms.NumberOfRetries.Value.ToString())
        Assert.Equal("FX15 alarm", services(eServiceType.Email).DefaultMessage)
    End Sub

    ''' <summary>
    ''' A comment among the firmware versions is no version, and a service without a default
    ''' message or parameters has none, whatever the service before it had.
    ''' </summary>
    <Fact>
    Public Sub CommentsAndMissingServiceElementsTakeNothingFromTheNodeBefore()
        ' A GUID in "N" format gives each run its own folder, so parallel or leftover runs do not
        ' collide.
        Dim devicesPath As String = Path.Combine(Path.GetTempPath(), "XmlDevices" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(devicesPath, "DEV"))
        ' FWVersion opens with a comment node before V2_0. F3 has a default message; F6, which
        ' comes after it, has none.
        File.WriteAllText(Path.Combine(devicesPath, Path.Combine("DEV", "DEV.xml")),
            "<Device><FWVersion><!-- V1_0 withdrawn --><V2_0><Treatments><Services>" &
            "<F3><Name>E-Mail</Name><HasDestinations>1</HasDestinations><DefaultPriority>2</DefaultPriority><DefaultMessage>Boiler alarm</DefaultMessage></F3>" &
            "<F6><Name>Printer</Name><HasDestinations>0</HasDestinations><DefaultPriority>3</DefaultPriority></F6>" &
            "</Services></Treatments></V2_0></FWVersion></Device>")
        Try
            Dim oBuilder As New XmlDeviceBuilder(devicesPath)

            Assert.Equal(New String() {"V2_0"}, oBuilder.BuildTemplate("DEV").SupportedFWVersions.Select(Function(v) v.Code).ToArray())
            Dim services As JALBERIO.FX.Devices.Services.Services = oBuilder.BuildServices(Nothing, "DEV", "V2_0")
            Assert.Equal("Boiler alarm", services(eServiceType.Email).DefaultMessage)
            ' Printer (F6) is read after E-mail (F3), so null here shows nothing carries over from
            ' the previous service element.
            Assert.Null(services(eServiceType.Printer).DefaultMessage)
        Finally
            ' The folder is removed recursively even when an assertion above fails.
            Directory.Delete(devicesPath, True)
        End Try
    End Sub

End Class
