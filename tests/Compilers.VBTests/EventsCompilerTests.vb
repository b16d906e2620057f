Imports System.IO
Imports System.Xml
Imports JALBERIO.Common
Imports JALBERIO.Common.Items
Imports JALBERIO.FX
Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Types
Imports Xunit

''' <summary>
''' The events of the sample application compiled as the events plug-in compiles them (003
''' UIPlugInManager.Compile): with the device's services and the host's point references.
''' </summary>
Public Class EventsCompilerTests

    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    <Fact()> _
    Public Sub TheSampleEventsCompileToDescriptorsWithTheirReferencesOffsetsAndPriorities()
        Dim db As DBConnections = DBConnections.CreateInstance(DataPath)
        Dim sample As New XmlDocument()
        sample.Load(Path.Combine(DataPath, Path.Combine("Samples", "AHUSample.apd")))
        Dim events As EventsCollection = New EventMngrAttrBase().Build(CType(sample.SelectSingleNode("Configuration/Events"), XmlElement))
        Dim points As New XmlDocument()
        points.LoadXml("<ApplicationPoints><Point Key=""PGeneric_Profile\CPS\CP2"" Reference=""4102"" Type=""108"" /></ApplicationPoints>")
        ' FX15 V2_0 services in order: E-mail, SMS, printer.
        Dim services As Services.Services = New XmlDeviceBuilder(db.DevicesPath).BuildServices(TypeBuilderEx.GetInstance(db.SNVTFile), "FX15", "V2_0")

        Dim area As EventsArea = New DistributedEventsCompiler(New CompileDictionary(points.DocumentElement), services).CompileEventsArea(events)

        Dim tables As New List(Of String)
        For Each table As CDBTable In area.Tables
            tables.Add(ExportManager.ByteToHex(table.Area))
        Next
        ' The system event after the user event has no point reference: zeros, not the user event's 4102.
        Assert.Equal(New String() { _
            "0102", _
            "02" & "19" & "4102" & "001A" & "122134000000" & _
            "00" & "19" & "0000" & "001F" & "221134000000", _
            "02" & "0100" & "0300"}, tables.ToArray())
    End Sub
    ''' <summary>
    ''' The event description table as the application compiler writes it (EventsCompiler.CompileEvents): a state
    ''' with no notifications after one with two gets an empty treatment map of its own.
    ''' </summary>
    <Fact()> _
    Public Sub AStateWithoutNotificationsAfterOneWithTwoGetsAnEmptyTreatmentMap()
        Dim eventsXml As New XmlDocument()
        eventsXml.LoadXml("<Events><Event Name=""HeatingMode"" ItemKey=""PGeneric_Profile\CPS\CP2"" Type=""User"" SendUI=""1"" AckReq=""0"" Broadcast=""0"">" & _
            "<NotificationPriorities><NotificationPriority ServiceID=""F3"" Priority=""1"" /><NotificationPriority ServiceID=""F4"" Priority=""2"" /></NotificationPriorities>" & _
            "<States><State Value=""1"" DisplayName=""Heating""><Notifications>" & _
            "<Notification ServiceID=""F3"" Message=""Heating"" DestinationKey=""C1"" /><Notification ServiceID=""F4"" Message=""Heating"" DestinationKey=""C1"" />" & _
            "</Notifications></State><State Value=""3"" DisplayName=""Cooling"" /></States></Event></Events>")
        Dim events As EventsCollection = New EventMngrAttrBase().Build(eventsXml.DocumentElement)
        Dim points As New XmlDocument()
        points.LoadXml("<ApplicationPoints><Point Key=""PGeneric_Profile\CPS\CP2"" Reference=""4102"" Type=""108"" /></ApplicationPoints>")

        Dim area As EventsArea = EventsCompiler.CompileEvents(New CompileDictionary(points.DocumentElement), events)

        ' Two states: value 1 with treatment bits 0 and 1, value 3 with none.
        Assert.Equal("02" & "0103" & "0300", ExportManager.ByteToHex(area.Tables(2).Area))
    End Sub

    ''' <summary>
    ''' A user event after a system event (EventsCompiler.CompileEvents): the system event has no conditions block,
    ''' so the user event's descriptor points at the first one, right after the descriptors.
    ''' </summary>
    <Fact()> _
    Public Sub AUserEventAfterASystemEventPointsAtItsOwnConditions()
        Dim eventsXml As New XmlDocument()
        eventsXml.LoadXml("<Events><Event Name=""ControllerRestart"" Type=""System"" SendUI=""1"" AckReq=""0"" Broadcast=""0""><States><State Value=""1"" DisplayName=""Restarted"" /></States></Event>" & _
            "<Event Name=""HeatingMode"" ItemKey=""PGeneric_Profile\CPS\CP2"" Type=""User"" SendUI=""1"" AckReq=""0"" Broadcast=""0""><States><State Value=""1"" DisplayName=""Heating"" /><State Value=""3"" DisplayName=""Cooling"" /></States></Event></Events>")
        Dim points As New XmlDocument()
        points.LoadXml("<ApplicationPoints><Point Key=""PGeneric_Profile\CPS\CP2"" Reference=""4102"" Type=""108"" /></ApplicationPoints>")

        Dim area As EventsArea = EventsCompiler.CompileEvents(New CompileDictionary(points.DocumentElement), New EventMngrAttrBase().Build(eventsXml.DocumentElement))

        ' Header 2 bytes and two 12-byte descriptors: the user event's conditions start at 26 (001A).
        Assert.Equal("0219" & "4102" & "001A", ExportManager.ByteToHex(area.Tables(1).Area).Substring(24, 12))
    End Sub

End Class
