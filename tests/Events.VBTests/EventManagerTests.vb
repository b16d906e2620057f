Imports System.Xml
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Services
Imports JALBERIO.FX.Events
Imports Xunit

''' <summary>
''' Covers three paths: events saved and read back through EventMngrAttrBase's attribute layout,
''' events read by EventMngrNodeBase from the element layout, and notification tags read from their
''' own element.
''' </summary>
Public Class EventManagerTests

    <Fact>
    Public Sub SavedEventsAreReadBackThroughTheAttributeLayout()
        Dim priority As New NotificationPriority()
        priority.ServiceType = eServiceType.Sms
        priority.Priority = 2
        ' The alarm state (value 1) has one e-mail notification to destination "C1". The normal
        ' state (value 0) is built with Nothing and listed first, so the alarm sits at index 1.
        Dim alarm As New LogicEventState("ALARM", "High alarm", 1, New Notifications())
        alarm.Treatments.Add(New Notification(eServiceType.Email, "Boiler fault", "C1", False))
        Dim normal As New LogicEventState("NORMAL", "Normal", 0, Nothing)
        Dim userEvent As New UserLogicEvent("Boiler", "D1/BI1", New NotificationPriority() {priority}, New ILogicEventState() {normal, alarm})
        userEvent.Broadcast = True
        userEvent.AckRequired = True
        Dim events As New EventsCollection()
        events.Add(userEvent)
        ' The system event uses the key "255" and a single POWER_UP state with value 3.
        events.Add(New SystemEvent("System Event", "255", Nothing, New ILogicEventState() {New SystemEventState("POWER_UP", "Power up", 3, Nothing, False)}))

        Dim doc As New XmlDocument()
        ' The returned node must be the document's new root element, so the checks below read the
        ' events as its children.
        Dim saved As XmlNode = New EventMngrAttrBase().SaveEventsArea(doc, events)
        Assert.Same(doc.DocumentElement, saved)
        ' AckRequired is written as "1", not as "True".
        Assert.Equal("1", saved.FirstChild.Attributes("AckReq").Value)
        ' The type is written as its display text, also for the enum's aliases of the value.
        Assert.Equal("User", saved.FirstChild.Attributes("Type").Value)

        ' A fresh EventMngrAttrBase reads the document, so only what was written to the XML can
        ' come back.
        Dim read As EventsCollection = New EventMngrAttrBase().Build(doc.DocumentElement)

        Assert.Equal(2, read.Count)
        ' Assert.IsType both checks the type and returns the cast object, which the later
        ' assertions use.
        Dim boiler As UserLogicEvent = Assert.IsType(Of UserLogicEvent)(read(0))
        Assert.Equal("Boiler", boiler.Name)
        Assert.Equal("D1/BI1", boiler.EventKey)
        Assert.True(boiler.Broadcast)
        ' SendUI was never set before saving and reads back False.
        Assert.False(boiler.SendUI)
        Assert.True(boiler.AckRequired)
        Assert.Equal(eServiceType.Sms, boiler.NotificationPriorities(0).ServiceType)
        Assert.Equal(2S, boiler.NotificationPriorities(0).Priority)
        ' States keep the order they were saved in: index 1 is the alarm state.
        Dim readAlarm As ILogicEventState = boiler.States(1)
        Assert.Equal("High alarm", readAlarm.DisplayName)
        Assert.Equal(1, readAlarm.Value)
        Assert.Equal("Boiler fault", readAlarm.Treatments(0).Message)
        Assert.Equal(eServiceType.Email, readAlarm.Treatments(0).ServiceType)
        ' A destination key starting with "C" is a contact, not a group.
        Assert.False(readAlarm.Treatments(0).DestinationGroup)
        ' A state saved without notifications reads back as Nothing, not as an empty collection.
        Assert.Null(boiler.States(0).Treatments)

        Dim system As SystemEvent = Assert.IsType(Of SystemEvent)(read(1))
        Assert.Equal(eEventType.System_event, system.Type)
        Assert.Equal("Power up", system.States(0).DisplayName)
        ' The second event read gets ExportIndex 1, its position in the collection.
        Assert.Equal(1, read(1).ExportIndex)
    End Sub

    <Fact>
    Public Sub SavedTrendEventIsReadBackAsTrendEvent()
        Dim events As New EventsCollection()
        events.Add(New TrendEvent("Trend Event", "255", Nothing, New ILogicEventState() {New TrendEventState("BUFFER_FULL", "Buffer full", 2, Nothing)}))
        Dim doc As New XmlDocument()
        Dim saved As XmlNode = New EventMngrAttrBase().SaveEventsArea(doc, events)
        ' The trend event is saved under the type text "Trend" and must come back as a TrendEvent
        ' of type Trend_system_event.
        Assert.Equal("Trend", saved.FirstChild.Attributes("Type").Value)

        Dim read As EventsCollection = New EventMngrAttrBase().Build(doc.DocumentElement)

        Dim trend As TrendEvent = Assert.IsType(Of TrendEvent)(read(0))
        Assert.Equal(eEventType.Trend_system_event, trend.Type)
        Dim state As TrendEventState = Assert.IsType(Of TrendEventState)(trend.States(0))
        Assert.Equal("Buffer full", state.DisplayName)
        Assert.Equal(2, state.Value)
    End Sub

    <Fact>
    Public Sub ElementLayoutBuildsSystemAndLogicEvents()
        Dim doc As New XmlDocument()
        ' The system event's XML sets priorities and AckReq="True", yet the checks below expect
        ' neither to be kept. A comment node sits between the two events. Service IDs map F3 to
        ' e-mail and F4 to SMS.
        doc.LoadXml(
            "<Events>" &
            "<SystemEvent Broadcast=""True"" SendUI=""True"" AckReq=""True"">" &
            "<Name>System Event</Name><ID>255</ID>" &
            "<Priorities><P><Service>F2</Service><Priority>1</Priority></P></Priorities>" &
            "<States><State Hidden=""true""><Name>BATTERY_LOW</Name><Value>4</Value></State></States>" &
            "</SystemEvent>" &
            "<!-- user events -->" &
            "<Event Broadcast=""False"" SendUI=""True"" AckReq=""False"">" &
            "<Name>Pump</Name><ItemKey>D1/BO3</ItemKey>" &
            "<Priorities><P><Service>F3</Service><Priority>5</Priority></P></Priorities>" &
            "<States><State><Name>ON</Name><DispName>Pump on</DispName><Value>1</Value>" &
            "<Treats><T><ID>F4</ID><Message>Pump started</Message><Destination>G1</Destination><GroupDestination>True</GroupDestination></T></Treats>" &
            "</State></States>" &
            "</Event>" &
            "</Events>")

        Dim read As EventsCollection = New EventMngrNodeBase().Build(doc.DocumentElement)

        Assert.Equal(2, read.Count)
        Dim system As SystemEvent = Assert.IsType(Of SystemEvent)(read(0))
        ' For a system event, the key comes from the ID element.
        Assert.Equal("255", system.EventKey)
        ' System events keep no priorities and never require an acknowledgement.
        Assert.Null(system.NotificationPriorities)
        Assert.False(system.AckRequired)
        Dim battery As SystemEventState = Assert.IsType(Of SystemEventState)(system.States(0))
        Assert.Equal("BATTERY_LOW", battery.DisplayName)
        Assert.True(battery.Hidden)

        Dim pump As UserLogicEvent = Assert.IsType(Of UserLogicEvent)(read(1))
        ' ExportIndex is 1 even though a comment node precedes this event, so comments are not
        ' counted as events.
        Assert.Equal(1, pump.ExportIndex)
        Assert.Equal("D1/BO3", pump.EventKey)
        Assert.False(pump.Broadcast)
        Assert.Equal(eServiceType.Email, pump.NotificationPriorities(0).ServiceType)
        Assert.Equal(5S, pump.NotificationPriorities(0).Priority)
        Dim started As INotification = pump.States(0).Treatments(0)
        Assert.Equal(eServiceType.Sms, started.ServiceType)
        Assert.Equal("G1", started.DestinationKey)
        Assert.True(started.DestinationGroup)
    End Sub

    <Fact>
    Public Sub NotificationTagsSkipCommentsBetweenTags()
        Dim doc As New XmlDocument()
        doc.LoadXml(
            "<NotificationTags>" &
            "<Tag><FW_Name>$DT</FW_Name><Tool_Name>Date and time</Tool_Name><Description>Date and time of the event</Description></Tag>" &
            "<!-- event tags -->" &
            "<Tag><FW_Name>$EV</FW_Name><Tool_Name>Event name</Tool_Name><Description>Name of the event</Description></Tag>" &
            "</NotificationTags>")

        Dim tags As NotificationTags = New EventMngrAttrBase().BuildEventNotificationTags(doc.DocumentElement)

        ' The comment between the two tags yields no tag, so the second tag is $EV.
        Assert.Equal(2, tags.Count)
        Assert.Equal("$EV", tags(1).FwName)
    End Sub

End Class
