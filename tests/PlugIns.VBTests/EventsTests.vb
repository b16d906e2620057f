Imports JALBERIO.FX.Interop.Events
Imports JALBERIO.FX.UI.Events
Imports Xunit

''' <summary>
''' The events plug-in as FX Builder runs it (020 EventsInterop): Initialize, LaunchPlugIn (the events window), Compile.
''' </summary>
Public Class EventsTests

    <Fact()>
    Public Sub EventsEditedInTheWindowComeBackAndCompileToTheEventsArea()
        Dim interop As New EventsInterop()
        interop.Initialize(DataPath, SampleApplication().OuterXml)
        WhenShown(Of FrmMain)(Sub(form)
                                  Dim grid As DataGridView = Find(Of DataGridView)(form, "dgvEvents")
                                  ' Columns: point, user name, send UI, UI ack, notify way, then E-Mail, SMS, Printer.
                                  grid.Rows(0).Cells(1).Value = "HeatingModeChanged"
                                  ' The sample gives each event an E-Mail priority only: the user gives SMS and Printer theirs.
                                  For Each row As DataGridViewRow In grid.Rows
                                      row.Cells(6).Value = "1 High"
                                      row.Cells(7).Value = "2"
                                  Next
                                  Find(Of Button)(form, "btOK").PerformClick()
                              End Sub)

        Dim eventsXml As String = interop.LaunchPlugIn()

        ' FX Builder keeps the edited events in the application and compiles the application's events.
        Dim app As XmlDocument = SampleApplication()
        Dim events As XmlDocumentFragment = app.CreateDocumentFragment()
        events.InnerXml = eventsXml
        app.DocumentElement.ReplaceChild(events, app.SelectSingleNode("/*/Events"))
        Dim renamed As XmlElement = CType(app.SelectSingleNode("/*/Events/Event[@Name='HeatingModeChanged']"), XmlElement)
        Assert.Equal("PGeneric_Profile\CPS\CP2", renamed.GetAttribute("ItemKey"))
        Assert.Equal(New String() {"F3=3", "F4=1", "F6=2"}, _
            renamed.SelectNodes("NotificationPriorities/NotificationPriority").Cast(Of XmlElement)().Select(Function(p) p.GetAttribute("ServiceID") & "=" & p.GetAttribute("Priority")).ToArray())

        Dim hex As String = interop.Compile(app.OuterXml, _
            "<ApplicationPoints><Point Key=""PGeneric_Profile\CPS\CP2"" Reference=""6001"" Type=""108"" /></ApplicationPoints>", _
            "<DevicePoints />", "FX15", "V2_0")
        ' Header (1, two events), the two states of the renamed event, each with the point's reference and the
        ' priorities per service (priority, service: 3 E-Mail, 1 SMS, 2 Printer), then the system event's table.
        Assert.Equal("0102" & _
                     "02" & "19" & "6001" & "001A" & "321124000000" & _
                     "00" & "19" & "6001" & "001F" & "321124000000" & _
                     "02" & "0100" & "0300", hex)
    End Sub

End Class
