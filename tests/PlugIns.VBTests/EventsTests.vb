Imports JALBERIO.FX.UI.Events
Imports Xunit

''' <summary>
''' The events plug-in as FX Builder runs it, through the host's events verb (020 EventsInterop): Initialize,
''' LaunchPlugIn (the events window), Compile.
''' </summary>
Public Class EventsTests

    <Fact()>
    Public Sub EventsEditedInTheWindowComeBackAndCompileToTheEventsArea()
        Dim eventsFile As String = Path.GetTempFileName()
        Dim hexFile As String = Path.GetTempFileName()
        ' The sample with an address book whose Group1 takes E-Mail.
        Dim apd As String = Path.GetTempFileName()
        Dim app As New XmlDocument()
        app.Load(Path.Combine(DataPath, "Samples", "AHUSample.apd"))
        app.DocumentElement.AppendChild(app.CreateElement("Services_Area")).InnerXml = "<AddressBook><Group><Key>G1</Key><Contact><Name>Caretaker</Name><Key>C1</Key>" & _
            "<Properties><Property><ServiceID>F3</ServiceID><Address>caretaker@example.com</Address></Property></Properties></Contact></Group></AddressBook>"
        app.Save(apd)
        Dim editing As Boolean = True
        WhenShown(Of FrmMain)(Sub(form)
                                  Dim events As DataGridView = Find(Of DataGridView)(form, "dgvEvents")
                                  ' Columns: point, user name, send UI, UI ack, notify way, then E-Mail, SMS, Printer (its
                                  ' priority the last, kept for it).
                                  Edit(events, events.Rows(0).Cells(1), Sub(control) control.Text = "HeatingModeChanged")
                                  ' E-Mail takes SMS's priority and SMS E-Mail's.
                                  Edit(events, events.Rows(0).Cells(5), Sub(control) CType(control, ComboBox).SelectedItem = "2")
                                  ' The event's Heating state is printed.
                                  Dim states As DataGridView = Find(Of DataGridView)(form, "dgvStates")
                                  Click(states, states.GetCellDisplayRectangle(5, 1, False))
                                  ' Heating is mailed to Group1: a right click on its E-Mail cell, Edit Notification in the menu
                                  ' shown, Group1's box ticked, the message typed, Ok.
                                  Click(states, states.GetCellDisplayRectangle(1, 1, False))
                                  Click(states, states.GetCellDisplayRectangle(3, 1, False), True)
                                  editing = states.IsCurrentCellInEditMode
                                  Dim menu As ToolStrip = ToolStripManager.FindToolStrip("ContextMenuStrip1")
                                  Assert.True(menu.Visible)
                                  WhenShown(Of FrmNotification)(Sub(dialog)
                                                                    Dim contacts As DataGridView = Find(Of DataGridView)(dialog, "dgvContact")
                                                                    Click(contacts, contacts.GetCellDisplayRectangle(0, 0, False))
                                                                    Find(Of TextBox)(dialog, "txtMessage").Text = "Heating on"
                                                                    Dim ok As Button = Find(Of Button)(dialog, "btOk")
                                                                    Click(ok, ok.ClientRectangle)
                                                                End Sub)
                                  Click(menu, menu.Items.Cast(Of ToolStripItem)().Single(Function(item) item.Text = "Edit Notification").Bounds)
                                  Find(Of Button)(form, "btOK").PerformClick()
                              End Sub)

        Assert.Equal(0, FxBuilderHost.Program.Main(New String() {"events", apd, eventsFile, hexFile}))
        Assert.False(editing)

        Dim saved As New XmlDocument()
        saved.Load(eventsFile)
        Dim renamed As XmlElement = CType(saved.SelectSingleNode("/Events/Event[@Name='HeatingModeChanged']"), XmlElement)
        Assert.Equal("PGeneric_Profile\CPS\CP2", renamed.GetAttribute("ItemKey"))
        Assert.Equal(New String() {"F3=2", "F4=1", "F6=3"}, _
            renamed.SelectNodes("NotificationPriorities/NotificationPriority").Cast(Of XmlElement)().Select(Function(p) p.GetAttribute("ServiceID") & "=" & p.GetAttribute("Priority")).ToArray())
        Assert.NotNull(renamed.SelectSingleNode("States/State[@Value='1']/Notifications/Notification[@ServiceID='F6']"))
        Assert.NotNull(renamed.SelectSingleNode("States/State[@Value='1']/Notifications/Notification[@ServiceID='F3'][@DestinationKey='G1'][@Message='Heating on']"))
        ' Header (1, two events), the descriptors of both events (the user event's with the point's reference, the system
        ' event's with none) and the priorities per service (priority, service: 2 E-Mail, 1 SMS, 4 Printer), then the renamed
        ' event's states: Heating mailed and printed.
        Assert.Equal("0102" & _
                     "02" & "19" & "6001" & "001A" & "221134000000" & _
                     "00" & "19" & "0000" & "001F" & "221134000000" & _
                     "02" & "0105" & "0300", File.ReadAllText(hexFile))
        File.Delete(eventsFile)
        File.Delete(hexFile)
        File.Delete(apd)
    End Sub

    ''' <summary>
    ''' The user enters the cell, changes its editing control and leaves the cell.
    ''' </summary>
    Private Shared Sub Edit(ByVal grid As DataGridView, ByVal cell As DataGridViewCell, ByVal change As Action(Of Control))
        grid.CurrentCell = cell
        grid.BeginEdit(True)
        change(grid.EditingControl)
        grid.EndEdit()
    End Sub

End Class
