Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Xml
Imports DevComponents.DotNetBar
Imports SimulatorPlugin
Imports Xunit

''' <summary>
''' The simulator window on the sample application, driven through its own menus and buttons as the user
''' drives it after FX Builder launched it.
''' </summary>
Public Class SimulatorWindowTests

    ''' <summary>
    ''' The host program's SimulationDocument turns the sample .apd copied under Data/Samples into
    ''' the document the window loads. The hardware tests alter what it returns before opening the
    ''' window.
    ''' </summary>
    Private Shared Function SampleApplication() As XmlDocument
        Dim bin As String = Path.GetDirectoryName(GetType(SimulatorWindowTests).Assembly.Location)
        Return FxBuilderHost.Program.SimulationDocument(Path.Combine(bin, "Data", "Samples", "AHUSample.apd"))
    End Function

    ''' <summary>
    ''' The bar manager is a non-public property of FrmMain read by reflection. Every tool bar, main
    ''' menu and context menu the tests use is reached through it.
    ''' </summary>
    Private Shared Function Bars(ByVal frm As FrmMain) As DotNetBarManager
        Return CType(GetType(FrmMain).GetProperty("DNetBarMngr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm, Nothing), DotNetBarManager)
    End Function

    ''' <summary>
    ''' Looks an item up by bar and item name, for example bRun on tlbProcessor.
    ''' </summary>
    Private Shared Function Item(ByVal frm As FrmMain, ByVal bar As String, ByVal name As String) As BaseItem
        Return Bars(frm).Bars(bar).Items(name)
    End Function

    ''' <summary>
    ''' Runs the test thread's message loop up to 401 times, with 10 ms sleeps in between, so for
    ''' about four seconds plus handler time. It returns as soon as until holds. It never fails on
    ''' timeout, so the assertions that follow report whatever state was reached.
    ''' </summary>
    Private Shared Sub Pump(ByVal until As Func(Of Boolean))
        For i As Integer = 0 To 400
            Application.DoEvents()
            If until() Then Return
            Thread.Sleep(10)
        Next
    End Sub

    ' The AHU macro as a .mcr file holds it: its device and firmware before the macro's profile and objects.
    Private Shared Function SampleMacro() As XmlDocument
        ' The sample .apd supplies the macro as well as the device and firmware elements placed
        ' before it.
        Dim apd As New XmlDocument()
        apd.Load(Path.Combine(Path.GetDirectoryName(GetType(SimulatorWindowTests).Assembly.Location), "Data", "Samples", "AHUSample.apd"))
        Dim mcr As New XmlDocument()
        ' The O_Macro element, copied deep, becomes the root of the new document.
        mcr.AppendChild(mcr.ImportNode(apd.SelectSingleNode("/*/AppObjects/O_Macro"), True))
        ' PrependChild puts each node ahead of the macro's children. FWVersion goes first and
        ' Device then goes in front of it, giving Device, FWVersion, then the macro's own content.
        For Each name As String In {"FWVersion", "Device"}
            mcr.DocumentElement.PrependChild(mcr.ImportNode(apd.DocumentElement(name), True))
        Next
        Return mcr
    End Function

    ''' <summary>
    ''' The window is filled as the launcher would fill it. The macro is used if given, else the
    ''' given application, else the sample. The third argument tells LoadApplication that the
    ''' document is a macro.
    ''' </summary>
    Private Shared Function Open(ByVal session As XmlDocument, Optional ByVal macro As XmlDocument = Nothing, Optional ByVal app As XmlDocument = Nothing) As FrmMain
        Dim frm As New FrmMain()
        frm.Init(Nothing)
        frm.LoadApplication(If(macro, If(app, SampleApplication())), session, macro IsNot Nothing)
        ' Units are set to SI after loading and before the window is shown.
        frm.UnitsSystemString = "SI"
        frm.Show()
        ' Pumping until bRun turns enabled lets the window finish loading the application before
        ' any test clicks on it.
        Pump(Function() Item(frm, "tlbProcessor", "bRun").Enabled)
        Return frm
    End Function

    ''' <summary>Answers the next dialog of type T (one that matches, where a match is given) as the user would.</summary>
    Private Shared Sub Answer(Of T As Form)(ByVal action As Action(Of T), Optional ByVal match As Func(Of T, Boolean) = Nothing)
        ' A WinForms timer ticks on the UI thread, so it also ticks inside a modal dialog's
        ' message loop. It must be started before the click that opens the dialog, because that
        ' click does not return while a modal dialog stays open.
        Dim timer As New System.Windows.Forms.Timer()
        timer.Interval = 50
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       ' Only a visible form of type T that passes match is taken.
                                       ' The timer stops before action runs, so a dialog nested in
                                       ' the action is not answered again by this same timer. With
                                       ' no matching form, the timer keeps ticking with no limit.
                                       If TypeOf f Is T AndAlso f.Visible AndAlso (match Is Nothing OrElse match(CType(f, T))) Then
                                           timer.Stop()
                                           action(CType(f, T))
                                           ' Return ends both the loop and this tick after the
                                           ' first answer, so each call answers one dialog.
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Mouse moves and keys through X, as the user gives them (xdotool's commands).</summary>
    Private Shared Sub Xdotool(ByVal commands As String)
        ' Runs xdotool as its own process and waits for it to exit, so the pointer moves and keys
        ' have gone out through X before the test goes on. It needs xdotool on the path and an X
        ' display.
        Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("xdotool", commands) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>Types over the text of the box (selected) as the user does: the pointer on it, the keys through X.</summary>
    Private Shared Sub Type(ByVal box As Control, ByVal text As String)
        ' A point a few pixels inside the box, turned into screen coordinates for xdotool. The
        ' box's text is expected selected, so the typed keys replace it.
        Dim at As Drawing.Point = box.PointToScreen(New Drawing.Point(4, 5))
        Xdotool("mousemove " & at.X & " " & at.Y & " type " & text)
        ' The keys from X reach the box through the message loop, so pumping until the text
        ' matches lets them arrive. If it never matches, Pump gives up and the test continues.
        Pump(Function() box.Text = text)
    End Sub

    Private Shared Function Control(Of T)(ByVal frm As FrmMain, ByVal name As String) As T
        ' FrmMain's controls are read as non-public properties by reflection and cast to the type
        ' asked for.
        Return CType(GetType(FrmMain).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm, Nothing), T)
    End Function

    ''' <summary>
    ''' Depth-first, each node before its children; the first match is returned, and Nothing when
    ''' none matches.
    ''' </summary>
    Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal match As Func(Of TreeNode, Boolean)) As TreeNode
        For Each node As TreeNode In nodes
            If match(node) Then Return node
            Dim found As TreeNode = FindNode(node.Nodes, match)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ' Right-clicks the node of the tree whose item matches, as the user does.
    Private Shared Sub RightClick(ByVal frm As FrmMain, ByVal treeName As String, ByVal match As Func(Of Object, Boolean))
        Dim tree As TreeView = Control(Of TreeView)(frm, treeName)
        ' Expanding the whole tree gives every node real bounds, so FindNode can reach it and it
        ' can be shown.
        tree.ExpandAll()
        ' Only BaseItemNode nodes carry an item, and match is given that item, not the node. If
        ' nothing matches, Nothing is passed on and the EnsureVisible call on it throws.
        RightClick(frm, tree, FindNode(tree.Nodes, Function(n) TypeOf n Is JALBERIO.FX.UI.BaseItemNode AndAlso match(CType(n, JALBERIO.FX.UI.BaseItemNode).BaseItem)))
    End Sub

    Private Shared Sub RightClick(ByVal frm As FrmMain, ByVal tree As TreeView, ByVal node As TreeNode)
        ' Scrolls the node into view, so its Bounds are client coordinates that a click can use.
        node.EnsureVisible()
        Dim at As System.Drawing.Rectangle = node.Bounds
        ' Calls the form's own handler, named after the tree plus _MouseUp, by reflection. It
        ' sends a right-button event 2 pixels inside the node's left edge at its vertical middle:
        ' bounds (20, 40, 80, 16) give the point (22, 48).
        GetType(FrmMain).GetMethod(tree.Name & "_MouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm,
            New Object() {tree, New MouseEventArgs(MouseButtons.Right, 1, at.X + 2, at.Y + at.Height \ 2, 0)})
    End Sub

    Private Shared Function Dispatcher(ByVal frm As FrmMain) As FXSimulatorEngine.Dispatcher
        ' The dispatcher is kept in FrmMain's private field _moDispatcher. The tests read its
        ' status and hook its events through it.
        Return CType(GetType(FrmMain).GetField("_moDispatcher", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), FXSimulatorEngine.Dispatcher)
    End Function

    ''' <summary>Stops the simulation from its button and waits until the controller stands still.</summary>
    Private Shared Sub Halt(ByVal frm As FrmMain)
        ' RaiseClick runs the Stop button's handlers directly, without mouse messages.
        Item(frm, "tlbProcessor", "bStop").RaiseClick()
        ' The clock text is taken as the starting point only once the dispatcher reports SimStop.
        Pump(Function() Dispatcher(frm).SimStatus = FXSimulatorEngine.eDispState.SimStop)
        ' The object cycle in progress still ends with its clock tick: wait until the clock stands still.
        Dim clock As BaseItem = Item(frm, "stbMain", "lblTime")
        Dim last As String = clock.Text
        ' Standing still means no change in the clock text for 1.2 seconds, and each change
        ' restarts that wait. A change at 0.9 s moves the end to 2.1 s.
        Dim still As Date = Date.Now.AddSeconds(1.2)
        Pump(Function()
                 If clock.Text <> last Then
                     last = clock.Text
                     still = Date.Now.AddSeconds(1.2)
                 End If
                 ' Pump's own limit of about four seconds still applies, so a clock that keeps
                 ' changing ends the wait unfinished.
                 Return Date.Now > still
             End Function)
    End Sub

    ''' <summary>
    ''' Depth-first search by type alone, which returns the first control of type T. The callers
    ''' expect the watch ListView, the tab control and the log viewer to be the first of their types
    ''' found.
    ''' </summary>
    Private Shared Function FindControl(Of T As Control)(ByVal parent As Control) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then Return CType(child, T)
            Dim found As T = FindControl(Of T)(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ' The rows of the watch list that the sheet tabs show on top.
    Private Shared Function ShownWatches(ByVal frm As FrmMain) As String()
        Dim tabs As DevComponents.DotNetBar.TabControl = FindControl(Of DevComponents.DotNetBar.TabControl)(frm)
        ' The page shown on top is the visible child at the middle of the tab control. That child
        ' is cast to the ListView that lists the sheet's watches.
        Dim list As ListView = CType(tabs.GetChildAtPoint(New System.Drawing.Point(tabs.Width \ 2, tabs.Height \ 2), GetChildAtPointSkip.Invisible), ListView)
        Return (From row In list.Items.Cast(Of ListViewItem)() Select row.Text).ToArray()
    End Function

    Private Shared Function Sheets(ByVal session As XmlDocument) As String()
        Dim names As New List(Of String)
        ' One name per Basket element of the session, in document order, so the first entry is the
        ' sheet the window starts with.
        For Each node As XmlNode In session.SelectNodes("/Session/Baskets/Basket/Name")
            names.Add(node.InnerText)
        Next
        Return names.ToArray()
    End Function

    Private Shared Function Watches(ByVal session As XmlDocument) As String()
        Dim watched As New List(Of String)
        For Each node As XmlNode In session.SelectNodes("/Session/Baskets/Basket/Watches/Watch")
            ' Each watch is given as its name and item key joined by a space, for example
            ' "Setpoint D1\RIN\Setpoint".
            watched.Add(node("Name").InnerText & " " & node("ItemKey").InnerText)
        Next
        Return watched.ToArray()
    End Function

    ' Sets the profile input from its context menu ("Set value", which also watches it) and gives it back.
    Private Shared Function SetInput(ByVal frm As FrmMain, ByVal name As String, ByVal value As String) As JALBERIO.FX.Profiles.DeviceNV
        Dim input As JALBERIO.FX.Profiles.DeviceNV = Nothing
        ' The predicate stores every item it is shown into input. When the search stops at a
        ' match, input holds the matching DeviceNV.
        RightClick(frm, "tvProfile", Function(item)
                                         input = TryCast(item, JALBERIO.FX.Profiles.DeviceNV)
                                         Return input IsNot Nothing AndAlso input.Name = name
                                     End Function)
        ' Set value also puts the input on the watch list, so callers read it back from the first
        ' row of the ListView.
        SetValue(frm, value)
        Return input
    End Function

    ' Gives the item right-clicked a value from its context menu ("Set value").
    Private Shared Sub SetValue(ByVal frm As FrmMain, ByVal value As String)
        ' Checking that the entry is visible before clicking makes a right-click on the wrong node
        ' fail here rather than later.
        Dim setValue As BaseItem = Bars(frm).ContextMenus("cTreeMenu").SubItems("bSetValue")
        Assert.True(setValue.Visible)
        ' The answer is armed before RaiseClick, because the numeric editor opens from that click.
        ' Invalid is cleared before the value is typed so the value counts.
        Answer(Of JALBERIO.Common.Types.UI.FrmNumeric)(Sub(dialog)
                                                          CType(dialog.Controls.Find("chkInvalid", True)(0), CheckBox).Checked = False
                                                          CType(dialog.Controls.Find("txtValue", True)(0), TextBox).Text = value
                                                          CType(dialog.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                                      End Sub)
        setValue.RaiseClick()
    End Sub

    ' Clicks the item where the window shows it: its button on a tool bar, its line in the menu open.
    Private Shared Sub Click(ByVal item As BaseItem)
        ' BaseItem keeps the ToolStripItem that shows it in its private field m_View. Clicking the
        ' item's Owner at the item's Bounds goes through the same mouse messages a user click
        ' brings.
        Dim view As ToolStripItem = CType(GetType(BaseItem).GetField("m_View", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(item), ToolStripItem)
        Mouse.Click(view.Owner, view.Bounds)
    End Sub

    ' Right-clicks the node of the tree and clicks the item of the menu that opens.
    Private Shared Sub Choose(ByVal frm As FrmMain, ByVal treeName As String, ByVal path As String, ByVal menuItem As String)
        Dim tree As TreeView = Control(Of TreeView)(frm, treeName)
        tree.ExpandAll()
        ' FullPath joins the node texts with the tree's separator, for example "Profile\Volatile
        ' Inputs\Setpoint", which is the form the callers pass in.
        Dim node As TreeNode = FindNode(tree.Nodes, Function(n) n.FullPath = path)
        node.EnsureVisible()
        ' A right click by mouse messages at the node's middle lets the tree's own handler open
        ' cTreeMenu; its item is then clicked where the menu shows it.
        Mouse.Click(tree, node.Bounds, True)
        Click(Bars(frm).ContextMenus("cTreeMenu").SubItems(menuItem))
    End Sub

    <Fact>
    Public Sub LaunchSimulatorShowsTheApplicationAndItsAboutBoxByMenuAndF1AndReturnsTheSessionSaved()
        ' LaunchSimulator fills session with the saved session XML, which is loaded once the call
        ' returns.
        Dim session As String = ""
        Dim about As New List(Of String), waited As New Diagnostics.Stopwatch()
        Dim timer As New System.Windows.Forms.Timer()
        timer.Interval = 100
        ' While LaunchSimulator runs the window, this timer polls every 100 ms for the loaded
        ' FrmMain and drives the test in two stages.
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       Dim frm As FrmMain = TryCast(f, FrmMain)
                                       ' Once the window has loaded the application (FrmMain_Shown done, no longer in its DoEvents).
                                       If frm IsNot Nothing AndAlso Item(frm, "tlbProcessor", "bRun").Enabled AndAlso
                                           Not CBool(GetType(FrmMain).GetField("mbFirstActivation", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)) Then
                                           ' F1 by key in the profile tree, through X and the window's own loop, then Help > About...
                                           ' by mouse: each About box read and its OK clicked.
                                           Dim readAbout As Action = Sub() Answer(Of FrmAbout)(Sub(box)
                                                                                               about.Add(box.Controls("lblTitle").Text & ", " & box.Controls("lblVersion").Text)
                                                                                               Mouse.Click(box.Controls("btnOK"), box.Controls("btnOK").ClientRectangle)
                                                                                           End Sub)
                                           ' First stage: the About reader is armed, then X clicks
                                           ' the profile tree's first node and presses F1. The
                                           ' Stopwatch being started marks that this stage is
                                           ' done.
                                           If Not waited.IsRunning Then
                                               readAbout()
                                               Dim tree As TreeView = Control(Of TreeView)(frm, "tvProfile")
                                               Dim at As Drawing.Point = tree.PointToScreen(tree.Nodes(0).Bounds.Location + New Drawing.Size(5, 5))
                                               Xdotool("mousemove " & at.X & " " & at.Y & " click 1 key F1")
                                               waited.Start()
                                           ElseIf about.Count = 1 OrElse waited.ElapsedMilliseconds > 5000 Then
                                               timer.Stop()
                                               readAbout()
                                               Click(Item(frm, "brMainMenu", "bHelp"))
                                               Click(Item(frm, "brMainMenu", "bHelp").SubItems("bAbout"))
                                               ' Save, then Exit, both raised directly. Closing the
                                               ' window lets LaunchSimulator return with the
                                               ' session.
                                               Item(frm, "tlbSession", "bSave").RaiseClick()
                                               Item(frm, "brMainMenu", "bSessionMenu").SubItems("bExit").RaiseClick()
                                           End If
                                           ' Return leaves the tick after the first FrmMain found,
                                           ' whichever stage ran.
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()

        ' The call blocks until the window is closed. The last argument, "US", is expected as the
        ' saved session's UnitSystem.
        Call New Simulator.SimulatorWrapper().LaunchSimulator(SampleApplication().OuterXml, session, False, Nothing, "US")

        Dim doc As New XmlDocument()
        doc.LoadXml(session)
        Assert.Equal(1, Sheets(doc).Length)
        Assert.Equal("US", doc.SelectSingleNode("/Session/UnitSystem").InnerText)
        ' Two entries, one from F1 and one from the Help menu, each made of the About box's title
        ' and version labels.
        Assert.Equal(New String() {"SimulatorPlugin, Version: Beta 0.0.0", "SimulatorPlugin, Version: Beta 0.0.0"}, about.ToArray())
    End Sub

    <Fact>
    Public Sub TheSessionSavedAndLoadedKeepsItsWatchSheetsAndWatchesAndNewStartsAgain()
        Dim frm As FrmMain = Open(Nothing)
        Answer(Of FrmNameSheet)(Sub(dialog)
                                     CType(dialog.Controls.Find("txtSheetName", True)(0), TextBox).Text = "Supply"
                                     dialog.DialogResult = DialogResult.OK
                                 End Sub)
        ' Setting DialogResult closes the sheet dialog with OK, so the new sheet Supply is on top
        ' when Set value adds the watch.
        Item(frm, "tlbSheet", "btnAddBasket").RaiseClick()
        SetInput(frm, "Setpoint", "21")
        RightClick(frm, "tvApplication", Function(item) TypeOf item Is JALBERIO.FX.Objects.Output)
        Bars(frm).ContextMenus("cTreeMenu").SubItems("bAddWatch").RaiseClick()
        ' Read before saving: the rows of the sheet shown on top, which are the two watches just
        ' added.
        Dim shown As String() = ShownWatches(frm)
        Item(frm, "tlbSession", "bSave").RaiseClick()
        Dim saved As XmlDocument = frm.SessionDoc
        frm.Close()

        ' The saved session is opened again and saved at once, so its sheets and watches can be
        ' compared with what was saved.
        frm = Open(saved)
        Item(frm, "tlbSession", "bSave").RaiseClick()
        Dim loaded As String() = Sheets(frm.SessionDoc)
        Dim watched As String() = Watches(frm.SessionDoc)
        ' New starts the session again, and the save after it is expected to hold only one sheet.
        Item(frm, "tlbSession", "bNew").RaiseClick()
        Item(frm, "tlbSession", "bSave").RaiseClick()
        Dim renewed As String() = Sheets(frm.SessionDoc)
        frm.Close()

        Assert.Equal(New String() {"Setpoint", "SupplyTempSensor.Value"}, shown)
        ' Two sheets: the one the window starts with, plus Supply.
        Assert.Equal(2, Sheets(saved).Length)
        Assert.Equal(Sheets(saved), loaded)
        Assert.Contains("Supply", loaded)
        ' The item keys as saved: D1\RIN\Setpoint for the profile input and D1/O1\ROU\Value for
        ' the sensor output.
        Assert.Equal(New String() {"Setpoint D1\RIN\Setpoint", "SupplyTempSensor.Value D1/O1\ROU\Value"}, watched)
        Assert.Equal(1, renewed.Length)
    End Sub

    <Fact>
    Public Sub RunMovesTheSimulationClockOnAndStopGivesTheButtonsBack()
        Dim frm As FrmMain = Open(Nothing)
        Dim simTime As BaseItem = Item(frm, "stbMain", "lblSimTime")
        Dim clock As BaseItem = Item(frm, "stbMain", "lblTime")

        ' Run greys bRun at once, and the simulated time is read once it shows 1.0.
        Item(frm, "tlbProcessor", "bRun").RaiseClick()
        Dim runEnabled As Boolean = Item(frm, "tlbProcessor", "bRun").Enabled
        Pump(Function() simTime.Text = "Simulation Time: 1.0")
        Dim runningTime As String = simTime.Text
        Item(frm, "tlbProcessor", "bStop").RaiseClick()
        ' A predicate that never holds runs Pump for its full four seconds, giving Stop time to
        ' give the buttons back.
        Pump(Function() False)

        Assert.False(runEnabled)
        Assert.Equal("Simulation Time: 1.0", runningTime)
        Assert.NotEqual("", clock.Text)
        Assert.True(Item(frm, "tlbProcessor", "bRun").Enabled)
        ' After stopping, the buttons are back as they were before the run: Run enabled and Stop
        ' greyed.
        Assert.False(Item(frm, "tlbProcessor", "bStop").Enabled)
        frm.Close()
    End Sub

    <Fact>
    Public Sub AWatchAddedFromTheObjectTreeOnThePIDOutputIsKeptInTheRenamedSheet()
        Dim frm As FrmMain = Open(Nothing)
        ' The PID loop's output is picked by its complete name, SupplyTempLoop.Output, among all
        ' the object outputs.
        RightClick(frm, "tvApplication", Function(item) TypeOf item Is JALBERIO.FX.Objects.Output AndAlso CType(item, JALBERIO.FX.Objects.Output).CompleteName = "SupplyTempLoop.Output")
        Dim menu As BaseItem = Bars(frm).ContextMenus("cTreeMenu")
        ' Read before the click, so the assertion checks that the menu offered Add watch for this
        ' output.
        Dim addWatchOffered As Boolean = menu.SubItems("bAddWatch").Visible
        menu.SubItems("bAddWatch").RaiseClick()
        ' Rename changes the name of the sheet on top, the one the watch went into.
        Answer(Of FrmNameSheet)(Sub(dialog)
                                     CType(dialog.Controls.Find("txtSheetName", True)(0), TextBox).Text = "Loop"
                                     dialog.DialogResult = DialogResult.OK
                                 End Sub)
        Item(frm, "tlbSheet", "btnRenameBasket").RaiseClick()
        Item(frm, "tlbSession", "bSave").RaiseClick()
        Dim session As XmlDocument = frm.SessionDoc
        frm.Close()

        Assert.True(addWatchOffered)
        Assert.Equal(New String() {"Loop"}, Sheets(session))
        ' One watch element in the session after the rename, under the single sheet Loop.
        Assert.Equal(1, session.SelectNodes("/Session/Baskets/Basket/Watches/Watch").Count)
    End Sub

    <Fact>
    Public Sub EachChangeOfAWatchedOutputThatTheControllerReportsUpdatesItsWatchOnce()
        Dim frm As FrmMain = Open(Nothing)
        RightClick(frm, "tvApplication", Function(item) TypeOf item Is JALBERIO.FX.Objects.Output AndAlso CType(item, JALBERIO.FX.Objects.Output).CompleteName = "SupplyTempLoop.Output")
        Bars(frm).ContextMenus("cTreeMenu").SubItems("bAddWatch").RaiseClick()
        Dim changes As Integer = 0, updates As Integer = 0
        ' Both handlers count with Interlocked, so the counts hold even if an event is raised on
        ' another thread than the test's.
        AddHandler Dispatcher(frm).ChangeDspWatchList, Sub(output, mode) Interlocked.Increment(changes)
        AddHandler Control(Of WatchManager)(frm, "moWatchMngr").UpdatedWatch, Sub(watch) Interlocked.Increment(updates)
        Item(frm, "tlbProcessor", "bRun").RaiseClick()
        Pump(Function() changes > 0)
        ' Halt waits until the clock stands still, so no change or update arrives after the counts
        ' are compared.
        Halt(frm)
        Item(frm, "tlbSession", "bSave").RaiseClick()
        frm.Close()

        Assert.True(changes > 0)
        ' Each change the dispatcher reports must give exactly one watch update, so the two counts
        ' must match.
        Assert.Equal(changes, updates)
    End Sub

    <Fact>
    Public Sub TheLoggerSavesItsFileWhereTheLogSettingsSayAndOnSaveLogAndTheGraphShowsTheTrack()
        ' A fresh folder per run, deleted with its files in Finally whatever the outcome.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "SimulatorLog" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim frm As FrmMain = Open(Nothing)
            RightClick(frm, "tvApplication", Function(item) TypeOf item Is JALBERIO.FX.Objects.Output)
            Bars(frm).ContextMenus("cTreeMenu").SubItems("bAddWatch").RaiseClick()
            Answer(Of FrmSettings)(Sub(dialog)
                                       CType(dialog.Controls.Find("chkAutoSave", True)(0), CheckBox).Checked = True
                                       CType(dialog.Controls.Find("txtDirectory", True)(0), TextBox).Text = folder
                                       CType(dialog.Controls.Find("txtFileName", True)(0), TextBox).Text = "Log.dat"
                                       ' A time frame of 2 with saving on makes the window stop
                                       ' the run, write the log into the folder and run on. The
                                       ' first file written is Log.dat0, which is read at the end.
                                       CType(dialog.Controls.Find("txtTimeFrame", True)(0), TextBox).Text = "2"
                                       CType(dialog.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                   End Sub)
            Item(frm, "brMainMenu", "bConfiguration").SubItems("bSettings").RaiseClick()

            Item(frm, "tlbProcessor", "bRun").RaiseClick()
            ' Kept in a local variable, so the lambdas below read the same dispatcher.
            Dim dispatcher As FXSimulatorEngine.Dispatcher = SimulatorWindowTests.Dispatcher(frm)
            ' The window stops the run, writes the log and runs on; then the user turns the saving off.
            Pump(Function() Directory.GetFiles(folder).Length > 0)
            ' Waits until the run has resumed after the log write, before the settings are changed
            ' again.
            Pump(Function() dispatcher.SimStatus = FXSimulatorEngine.eDispState.SimRun)
            Answer(Of FrmSettings)(Sub(dialog)
                                       CType(dialog.Controls.Find("chkAutoSave", True)(0), CheckBox).Checked = False
                                       CType(dialog.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                   End Sub)
            Item(frm, "brMainMenu", "bConfiguration").SubItems("bSettings").RaiseClick()
            ' Saving is off again, and the run must be going before Halt stops it.
            Pump(Function() dispatcher.SimStatus = FXSimulatorEngine.eDispState.SimRun)
            Halt(frm)
            Dim graph As GraphicViewer.UCLogviewer = FindControl(Of GraphicViewer.UCLogviewer)(frm)
            ' One track in the graph for the one watch.
            Dim tracks As Integer = graph.Chart.Series.Count
            ' Save log writes Log.tmp into the temp folder. Deleting it first ensures that the
            ' file read later comes from this run.
            Dim saved As String = Path.Combine(Path.GetTempPath(), "Log.tmp")
            File.Delete(saved)
            Item(frm, "brMainMenu", "bLoggerMenu").SubItems("bSaveLog").RaiseClick()
            Item(frm, "tlbSession", "bSave").RaiseClick()
            frm.Close()

            Dim log As New XmlDocument()
            ' The first auto-saved file takes the configured name with 0 added to it.
            log.Load(Path.Combine(folder, "Log.dat0"))
            Assert.NotNull(log.DocumentElement)
            Assert.Equal(1, tracks)
            log.Load(saved)
            ' The saved log holds exactly one Track under Session/Tracks.
            Assert.Equal(1, log.SelectNodes("/Session/Tracks/Track").Count)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each case gives a folder under the temp path, a time frame and the caption of the warning
    ''' expected. With an empty folder the path is the temp folder itself, which exists, so only the
    ''' empty time frame is wrong. With "NoSuchLogFolder" the time frame 5 is valid and only the
    ''' folder is missing.
    ''' </summary>
    <Theory>
    <InlineData("", "", "No time frames")>
    <InlineData("NoSuchLogFolder", "5", "No folder path")>
    Public Sub LogSavingRefusesTimeFramesThatAreNoNumberOrAMissingFolderAndKeepsTheSettingsAsTheyWere(ByVal folder As String, ByVal frames As String, ByVal expected As String)
        Dim frm As FrmMain = Open(Nothing)
        Dim failure As Exception = Nothing, warning As String = Nothing, shown As String() = Nothing
        ' Saving on, a file name, and time frames that are no number or a folder that is missing: OK, the warning's OK, then Cancel.
        Answer(Of FrmSettings)(Sub(dialog)
                                   CType(dialog.Controls.Find("chkAutoSave", True)(0), CheckBox).Checked = True
                                   ' Combined with the temp path, so the first case points at a
                                   ' folder that exists.
                                   dialog.Controls.Find("txtDirectory", True)(0).Text = Path.Combine(Path.GetTempPath(), folder)
                                   dialog.Controls.Find("txtFileName", True)(0).Text = "Other.dat"
                                   dialog.Controls.Find("txtTimeFrame", True)(0).Text = frames
                                   ' The warning is found by its caption: only a form whose Text
                                   ' equals expected is taken, and its first button is pressed.
                                   Answer(Of Form)(Sub(box)
                                                       warning = box.Text
                                                       box.Controls.OfType(Of Button)().First().PerformClick()
                                                   End Sub, Function(box) box.Text = expected)
                                   ' An exception out of OK would end the handler before Cancel.
                                   ' Catching it lets the test assert that none happened and still
                                   ' close the dialog.
                                   Try
                                       CType(dialog.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                   Catch ex As Exception
                                       failure = ex
                                   End Try
                                   ' Cancel drops the edits. The second opening then checks that
                                   ' nothing was kept.
                                   CType(dialog.Controls.Find("btnCancel", True)(0), Button).PerformClick()
                               End Sub)
        Item(frm, "brMainMenu", "bConfiguration").SubItems("bSettings").RaiseClick()
        ' Opened again, the dialog shows the settings the window started with.
        Answer(Of FrmSettings)(Sub(dialog)
                                   shown = {CType(dialog.Controls.Find("chkAutoSave", True)(0), CheckBox).Checked.ToString(),
                                            dialog.Controls.Find("txtFileName", True)(0).Text, dialog.Controls.Find("txtTimeFrame", True)(0).Text}
                                   CType(dialog.Controls.Find("btnCancel", True)(0), Button).PerformClick()
                               End Sub)
        Item(frm, "brMainMenu", "bConfiguration").SubItems("bSettings").RaiseClick()
        frm.Close()

        Assert.Null(failure)
        Assert.Equal(expected, warning)
        ' The settings the window starts with: saving off, Log.dat, and time frames of -1.
        Assert.Equal(New String() {"False", "Log.dat", "-1"}, shown)
    End Sub

    <Fact>
    Public Sub AValueSetOnAProfileInputIsShownByItsWatchInSIAndUSAndReachesTheController()
        Dim frm As FrmMain = Open(Nothing)
        ' Set value also adds the watch, so the watch is the first row of the list and its second
        ' column shows the value.
        Dim setpoint As JALBERIO.FX.Profiles.DeviceNV = SetInput(frm, "Setpoint", "21")
        Dim watch As ListViewItem = FindControl(Of ListView)(frm).Items(0)
        Dim shown As String = watch.SubItems(1).Text

        ' One run writes the input into the controller; stopped, the controller's value is read back.
        Item(frm, "tlbProcessor", "bRun").RaiseClick()
        ' After one simulated second the input has been written into the controller. Halt then
        ' waits for the clock to stop before the controller is read.
        Pump(Function() Item(frm, "stbMain", "lblSimTime").Text = "Simulation Time: 1.0")
        Halt(frm)
        ' AddWatch in InstantWatching mode returns the controller's current value of the input,
        ' which is compared as text.
        Dim inController As String = Dispatcher(frm).AddWatch(setpoint, JALBERIO.FX.eWatchMode.InstantWatching).ToString()
        Answer(Of JALBERIO.Common.Types.UI.FrmUnits)(Sub(dialog)
                                                        CType(dialog.Controls.Find("rdbUS", True)(0), RadioButton).Checked = True
                                                        CType(dialog.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                                    End Sub)
        ' Switching units to US through the menu changes the same watch row: 21 °C is shown as
        ' 69.8 °F (21 × 1.8 + 32 = 69.8).
        Item(frm, "brMainMenu", "bConfiguration").SubItems("bUnits").RaiseClick()
        Dim shownInUS As String() = {watch.SubItems(1).Text, watch.SubItems(2).Text}
        Item(frm, "tlbSession", "bSave").RaiseClick()
        frm.Close()

        Assert.Equal("Setpoint", watch.Text)
        Assert.Equal("21", shown)
        Assert.Equal("21", inController)
        Assert.Equal(New String() {"69.8", "°F"}, shownInUS)
    End Sub

    <Fact>
    Public Sub AMacroInputTakesATypeFromSetTypeAndTheSessionRuns()
        ' With a macro given, Open passes True as LoadApplication's third argument.
        Dim frm As FrmMain = Open(Nothing, SampleMacro())
        Dim setpoint As JALBERIO.FX.Profiles.DeviceNV = Nothing
        RightClick(frm, "tvProfile", Function(item)
                                         setpoint = TryCast(item, JALBERIO.FX.Profiles.DeviceNV)
                                         Return setpoint IsNot Nothing AndAlso setpoint.Name = "Setpoint"
                                     End Function)
        Dim offered As New List(Of String)
        ' The offered types are copied before one is chosen. With none offered, the dialog is
        ' cancelled, so the assertions fail instead of the test hanging.
        Answer(Of FrmSelectType)(Sub(dialog)
                                     Dim types As ComboBox = CType(dialog.Controls.Find("cmbTypes", True)(0), ComboBox)
                                     offered.AddRange(types.Items.Cast(Of String))
                                     types.SelectedItem = "SNVT_105"
                                     CType(dialog.Controls.Find(If(offered.Count > 0, "btnOk", "btnCancel"), True)(0), Button).PerformClick()
                                 End Sub)
        Bars(frm).ContextMenus("cTreeMenu").SubItems("bSetType").RaiseClick()
        ' After Set type, the macro input has a type.
        Assert.NotNull(setpoint.Type)

        Item(frm, "tlbProcessor", "bRun").RaiseClick()
        Pump(Function() Item(frm, "stbMain", "lblSimTime").Text = "Simulation Time: 1.0")
        Dim running As String = Item(frm, "stbMain", "lblSimTime").Text
        Halt(frm)
        Item(frm, "tlbSession", "bSave").RaiseClick()
        frm.Close()

        offered.Sort()
        ' Sorted first, so the assertion does not depend on the order the dialog lists the types
        ' in.
        Assert.Equal(New String() {"SNVT_105", "SNVT_113", "SNVT_81"}, offered.ToArray())
        Assert.Equal("SNVT_105", setpoint.Type.ID.ToString())
        Assert.Equal("Simulation Time: 1.0", running)
    End Sub

    <Fact>
    Public Sub AHardwareChannelShowsItsPortAndAValueSetOnItIsShownByItsWatchAndStepsAndRuns()
        ' A second sensor on AI1, an NTC 10K: the channel takes its type from Set type.
        Dim app As XmlDocument = SampleApplication()
        ' A copy of the sample's AI sensor with Setup changed to 39 and a new name, appended next
        ' to the original so both sit on the same channel.
        Dim ntc As XmlNode = app.SelectSingleNode("//O_AI_ID").Clone()
        ntc.SelectSingleNode("Attributes/Setup").InnerText = "39"
        ntc.SelectSingleNode("UserName").InnerText = "ReturnTempSensor"
        app.SelectSingleNode("//O_AI_ID").ParentNode.AppendChild(ntc)
        Dim frm As FrmMain = Open(Nothing, Nothing, app)
        Dim tree As TreeView = Control(Of TreeView)(frm, "tvHardware")
        tree.ExpandAll()
        ' The channel node is found by its text. The test expects it under Analog, with the sensor
        ' as its first child node.
        Dim channel As TreeNode = FindNode(tree.Nodes, Function(n) n.Text = "AI1")
        RightClick(frm, tree, channel)
        Answer(Of FrmSelectType)(Sub(dialog)
                                     CType(dialog.Controls.Find("cmbTypes", True)(0), ComboBox).SelectedItem = "AI_NTC10K"
                                     CType(dialog.Controls.Find("btnOk", True)(0), Button).PerformClick()
                                 End Sub)
        Bars(frm).ContextMenus("cTreeMenu").SubItems("bSetType").RaiseClick()
        RightClick(frm, tree, channel)
        ' The tree's selection is set again by a right click before Set value, so the value goes
        ' to the channel.
        SetValue(frm, "18.5")
        Dim watch As ListViewItem = FindControl(Of ListView)(frm).Items(0)
        ' The first step, then a run, write the NTC reading of the value into the controller's AI1 (on-board, not XTXP).
        Dim simTime As BaseItem = Item(frm, "stbMain", "lblSimTime")
        ' The step moves the simulated time to 0.5, and the run continues from there to 1.5.
        Item(frm, "tlbProcessor", "bStep").RaiseClick()
        Pump(Function() simTime.Text = "Simulation Time: 0.5")
        Dim stepped As String = simTime.Text
        Item(frm, "tlbProcessor", "bRun").RaiseClick()
        Pump(Function() simTime.Text = "Simulation Time: 1.5")
        Dim ran As String = simTime.Text
        Halt(frm)
        Item(frm, "tlbSession", "bSave").RaiseClick()
        frm.Close()

        ' These node texts are still readable after the window has closed.
        Assert.Equal("Analog", channel.Parent.Text)
        Assert.Equal("SupplyTempSensor", channel.Nodes(0).Text)
        Assert.Equal(New String() {"Simulation Time: 0.5", "Simulation Time: 1.5"}, {stepped, ran})
        Assert.Equal(New String() {"SupplyTempSensor", "18.5"}, {watch.Text, watch.SubItems(1).Text})
    End Sub

    <Fact>
    Public Sub AChannelTypeSetAndSavedIsTheChannelsTypeWhenTheSessionIsLoadedAgainAndTheSessionRuns()
        ' AI2 holds a 0-10 V transmitter and an NTC 10K sensor: its type is the transmitter's until Set type.
        Dim app As XmlDocument = SampleApplication()
        Dim sensor As XmlNode = app.SelectSingleNode("//O_AI_ID")
        ' Two more sensors on channel 2, with Setup 1 and 39, named Return1 and Return39. The
        ' original sensor stays on its own channel.
        For Each setup As String In {"1", "39"}
            Dim other As XmlNode = sensor.Clone()
            other.SelectSingleNode("UserName").InnerText = "Return" & setup
            other.SelectSingleNode("Attributes/Channel").InnerText = "2"
            other.SelectSingleNode("Attributes/Setup").InnerText = setup
            sensor.ParentNode.AppendChild(other)
        Next
        ' The full path of the AI2 node, in the form Choose compares with FullPath.
        Const AI2 As String = "Device Hardware\HW Inputs\Analog\AI2"
        Dim frm As FrmMain = Open(Nothing, Nothing, app)
        Answer(Of FrmSelectType)(Sub(dialog)
                                     CType(dialog.Controls.Find("cmbTypes", True)(0), ComboBox).SelectedItem = "AI_NTC10K"
                                     Dim ok As Control = dialog.Controls.Find("btnOk", True)(0)
                                     ' OK is clicked by mouse messages rather than PerformClick.
                                     Mouse.Click(ok, ok.ClientRectangle)
                                 End Sub)
        Choose(frm, "tvHardware", AI2, "bSetType")
        Answer(Of JALBERIO.Common.Types.UI.FrmNumeric)(Sub(dialog)
                                                          CType(dialog.Controls.Find("chkInvalid", True)(0), CheckBox).Checked = False
                                                          dialog.Controls.Find("txtValue", True)(0).Text = "18.5"
                                                          Dim ok As Control = dialog.Controls.Find("btnOK", True)(0)
                                                          Mouse.Click(ok, ok.ClientRectangle)
                                                      End Sub)
        Choose(frm, "tvHardware", AI2, "bSetValue")
        Click(Item(frm, "tlbSession", "bSave"))
        Dim saved As XmlDocument = frm.SessionDoc
        frm.Close()

        ' Reopened with the saved session and the same altered application, so AI2's saved type
        ' can be read back.
        frm = Open(saved, Nothing, app)
        Dim shown As String = Nothing
        Answer(Of FrmSelectType)(Sub(dialog)
                                     ' The combo box shows AI2's saved type. Cancel leaves it
                                     ' unchanged.
                                     shown = dialog.Controls.Find("cmbTypes", True)(0).Text
                                     Dim cancel As Control = dialog.Controls.Find("btnCancel", True)(0)
                                     Mouse.Click(cancel, cancel.ClientRectangle)
                                 End Sub)
        Choose(frm, "tvHardware", AI2, "bSetType")
        Dim watched As String() = ShownWatches(frm)
        Click(Item(frm, "tlbProcessor", "bRun"))
        Pump(Function() Item(frm, "stbMain", "lblSimTime").Text = "Simulation Time: 1.0")
        Dim running As String = Item(frm, "stbMain", "lblSimTime").Text
        Halt(frm)
        frm.Close()

        Assert.Equal("AI_NTC10K", shown)
        ' The watch from Set value survives the reload and is named after Return1, the first
        ' sensor appended on AI2.
        Assert.Equal(New String() {"Return1"}, watched)
        Assert.Equal("Simulation Time: 1.0", running)
    End Sub

    <Fact>
    Public Sub ASheetAddedAfterASheetWasRemovedShowsItsOwnWatch()
        Dim frm As FrmMain = Open(Nothing)
        ' Sheet A is added and removed at once, then B is added, so B is created after a removal.
        For Each sheet As String In {"A", "B"}
            Answer(Of FrmNameSheet)(Sub(dialog)
                                         dialog.Controls.Find("txtSheetName", True)(0).Text = sheet
                                         dialog.DialogResult = DialogResult.OK
                                     End Sub)
            Click(Item(frm, "tlbSheet", "btnAddBasket"))
            ' Remove takes the sheet on top, which is A, just added.
            If sheet = "A" Then Click(Item(frm, "tlbSheet", "btnRemoveBasket"))
        Next
        ' The watch goes into B, now on top, and the rows read are B's.
        Choose(frm, "tvApplication", "Objects\SupplyTempSensor\Outputs\Value", "bAddWatch")
        Dim shown As String() = ShownWatches(frm)
        Click(Item(frm, "tlbSession", "bSave"))
        Dim session As XmlDocument = frm.SessionDoc
        frm.Close()

        ' The starting sheet Default remains, A is gone and B is kept.
        Assert.Equal(New String() {"Default", "B"}, Sheets(session))
        Assert.Equal(New String() {"SupplyTempSensor.Value"}, shown)
    End Sub

    <Fact>
    Public Sub AProfileWatchRemovedBeforeTheFirstRunLeavesTheOtherWatchAndAfterNewTheApplicationRuns()
        Dim frm As FrmMain = Open(Nothing)
        ' Two profile outputs are watched, and the first row, ValvePos, is then removed through
        ' its context menu.
        For Each output As String In {"ValvePos", "SupplyTemp"}
            Choose(frm, "tvProfile", "Profile\Volatile Outputs\" & output, "bAddWatch")
        Next
        Dim list As ListView = FindControl(Of ListView)(frm)
        ' A right click on the first row opens cWatchMenu.
        Mouse.Click(list, list.Items(0).Bounds, True)
        Click(Bars(frm).ContextMenus("cWatchMenu").SubItems("bRemoveWatchItem"))
        Click(Item(frm, "tlbSession", "bSave"))
        Dim kept As String() = Watches(frm.SessionDoc)
        ' New leaves the dispatcher the watches of the application before, never compiled.
        Click(Item(frm, "tlbSession", "bNew"))
        Click(Item(frm, "tlbProcessor", "bRun"))
        Pump(Function() Item(frm, "stbMain", "lblSimTime").Text = "Simulation Time: 1.0")
        Dim running As String = Item(frm, "stbMain", "lblSimTime").Text
        Halt(frm)
        Click(Item(frm, "tlbSession", "bSave"))
        frm.Close()

        ' Only SupplyTemp remains in the saved session.
        Assert.Equal(New String() {"SupplyTemp D1\ROU\SupplyTemp"}, kept)
        Assert.Equal("Simulation Time: 1.0", running)
        ' frm.SessionDoc still holds the last session saved, even after Close.
        Assert.Equal(New String() {"Default"}, Sheets(frm.SessionDoc))
    End Sub

    ' Opens the menu of the menu bar by mouse and reads the entries it shows, " (greyed)" after each one greyed out.
    Private Shared Function Shown(ByVal frm As FrmMain, ByVal menu As String) As String()
        Dim header As BaseItem = Item(frm, "brMainMenu", menu)
        Click(header)
        ' The header's ToolStripMenuItem is taken from m_View, and its drop-down items are read
        ' while the menu is open.
        Dim view As ToolStripMenuItem = CType(GetType(BaseItem).GetField("m_View", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(header), ToolStripMenuItem)
        ' Only visible entries are read, with separators skipped and ampersands removed. A
        ' disabled "&Stop" becomes "Stop (greyed)".
        Dim entries As String() = (From entry In view.DropDownItems.Cast(Of ToolStripItem)() Where entry.Visible AndAlso Not TypeOf entry Is ToolStripSeparator
                                   Select entry.Text.Replace("&", "") & If(entry.Enabled, "", " (greyed)")).ToArray()
        ' A second click on the header closes the menu again.
        Click(header)
        Return entries
    End Function

    <Fact>
    Public Sub TheSessionAndProcessorMenusOfferWhatTheToolBarsOfferBeforeDuringAndAfterARun()
        Dim frm As FrmMain = Open(Nothing)
        ' Both menus read before the run, to compare with the reading after it.
        Dim before As String()() = {Shown(frm, "bSessionMenu"), Shown(frm, "bProcessorMenu")}
        Click(Item(frm, "brMainMenu", "bProcessorMenu"))
        Click(Item(frm, "brMainMenu", "bProcessorMenu").SubItems("bRun"))
        Pump(Function() Item(frm, "stbMain", "lblSimTime").Text = "Simulation Time: 1.0")
        Dim running As String()() = {Shown(frm, "bSessionMenu"), Shown(frm, "bProcessorMenu")}
        Click(Item(frm, "brMainMenu", "bProcessorMenu"))
        Click(Item(frm, "brMainMenu", "bProcessorMenu").SubItems("bStop"))
        ' A full pump lets the stop take effect before the menus are read again.
        Pump(Function() False)
        Dim after As String()() = {Shown(frm, "bSessionMenu"), Shown(frm, "bProcessorMenu")}
        frm.Close()

        Assert.Equal(New String() {"New", "Save", "Exit"}, before(0))
        Assert.Equal(New String() {"Run", "Stop (greyed)", "Step"}, before(1))
        Assert.Equal(New String() {"New (greyed)", "Save (greyed)", "Exit"}, running(0))
        Assert.Equal(New String() {"Run (greyed)", "Stop", "Step (greyed)"}, running(1))
        ' After the stop, both menus must match what they showed before the run.
        Assert.Equal(before, after)
    End Sub

    <Fact>
    Public Sub AValueOutOfRangeIsRefusedAndTheValueTakenThenRunsAndNewLeaveTheWindowUp()
        Dim frm As FrmMain = Open(Nothing)
        Dim refused As String = Nothing
        ' The test thread runs the window. A Layout event on any other thread is the finalizer
        ' case described below.
        Dim window As Thread = Thread.CurrentThread, laidOutElsewhere As Boolean = False
        Answer(Of JALBERIO.Common.Types.UI.FrmNumeric)(Sub(dialog)
                                                          ' Once gone, the editor is laid out again only where its warning box, disposed on the
                                                          ' finalizer thread, leaves it: there with its fonts finalized (GDI+ InvalidParameter, host ended).
                                                          AddHandler dialog.Layout, Sub() laidOutElsewhere = laidOutElsewhere OrElse Thread.CurrentThread IsNot window
                                                          Dim ok As Control = dialog.Controls.Find("btnOK", True)(0)
                                                          Dim invalid As Control = dialog.Controls.Find("chkInvalid", True)(0)
                                                          ' A mouse click toggles Invalid, so the typed value
                                                          ' is the one OK checks.
                                                          Mouse.Click(invalid, invalid.ClientRectangle)
                                                          ' 400 is typed through X over the selected text, and
                                                          ' the editor is expected to refuse it.
                                                          Type(dialog.Controls.Find("txtValue", True)(0), "400")
                                                          ' The warning that OK brings, owned by the editor: its OK clicked.
                                                          Answer(Of Form)(Sub(box)
                                                                              Dim shut As Button = box.Controls.OfType(Of Button)().First()
                                                                              Mouse.Click(shut, shut.ClientRectangle)
                                                                          End Sub, Function(box) box.Owner Is dialog)
                                                          Mouse.Click(ok, ok.ClientRectangle)
                                                          ' Read after the refusal and before 22 is typed. The
                                                          ' box is expected to show 327.66 instead of 400.
                                                          refused = dialog.Controls.Find("txtValue", True)(0).Text
                                                          Type(dialog.Controls.Find("txtValue", True)(0), "22")
                                                          Mouse.Click(ok, ok.ClientRectangle)
                                                      End Sub)
        Choose(frm, "tvProfile", "Profile\Volatile Inputs\Setpoint", "bSetValue")
        Dim shown As String = FindControl(Of ListView)(frm).Items(0).SubItems(1).Text
        ' Five rounds of run, halt, save and new. Each ends with a forced collection, so what the
        ' window released is finalized while the window is still open.
        For i As Integer = 1 To 5
            Click(Item(frm, "tlbProcessor", "bRun"))
            Pump(Function() Item(frm, "stbMain", "lblSimTime").Text = "Simulation Time: 1.0")
            Halt(frm)
            Click(Item(frm, "tlbSession", "bSave"))
            Click(Item(frm, "tlbSession", "bNew"))
            ' What the window no longer holds is finalized now, as Mono's finalizer thread does a little later.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Next
        Click(Item(frm, "tlbSession", "bSave"))
        frm.Close()

        ' The refused entry was replaced by 327.66, and the value taken, 22, is what the watch
        ' shows.
        Assert.Equal(New String() {"327.66", "22"}, {refused, shown})
        Assert.Equal(New String() {"Default"}, Sheets(frm.SessionDoc))
        Assert.False(laidOutElsewhere)
    End Sub

End Class
