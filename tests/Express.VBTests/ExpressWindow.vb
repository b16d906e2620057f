Imports System.Configuration
Imports System.Reflection
Imports DevComponents.DotNetBar
Imports JALBERIO.Skin.Core
Imports JALBERIO.Skin.Core.UI.Controls
Imports Xunit

''' <summary>
''' FX Builder Express's main window as the user drives it: menu items clicked through the bar
''' manager, the dialogs they open answered as the user would (Mono's dialogs).
''' </summary>
Friend Class ExpressWindow
    Implements IDisposable

    Public Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Form As FXBuilderExpress.FrmMain

    Public Sub New()
        Form = New FXBuilderExpress.FrmMain()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Form.Dispose()
    End Sub

    Public ReadOnly Property Bars() As DotNetBarManager
        Get
            Return CType(GetType(FXBuilderExpress.FrmMain).GetProperty("NetBarManager", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form, Nothing), DotNetBarManager)
        End Get
    End Property

    Public Function Item(ByVal name As String) As BaseItem
        Return Bars.GetItem(name)
    End Function

    ''' <summary>
    ''' Clicks an enabled menu item; the handlers run before this returns (dialogs are modal).
    ''' </summary>
    Public Sub Click(ByVal name As String)
        Assert.True(Item(name).Enabled, name & " is disabled")
        Item(name).RaiseClick()
        Application.DoEvents()
    End Sub

    Public ReadOnly Property Skins() As SkinManager
        Get
            Return Form.Controls.OfType(Of SkinManager)().First()
        End Get
    End Property

    Public Function TabNames() As String()
        Return Skins.Skin.Tabs.Cast(Of Tab)().Select(Function(t) t.Name).ToArray()
    End Function

    ''' <summary>
    ''' A variable of a skin tab as its grid reads and writes it.
    ''' </summary>
    Public Property Value(ByVal tabName As String, ByVal name As String) As Object
        Get
            Dim unit As EditableUnit = Skins.Skin.Tabs.Cast(Of Tab)().First(Function(t) t.Name = tabName).EditableUnit
            Return unit.GetType().GetProperty(name).GetValue(unit, Nothing)
        End Get
        Set(ByVal value As Object)
            Dim unit As EditableUnit = Skins.Skin.Tabs.Cast(Of Tab)().First(Function(t) t.Name = tabName).EditableUnit
            unit.GetType().GetProperty(name).SetValue(unit, value, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Types into the value of the shown skin tab's selected row and presses Return: the value
    ''' clicked, emptied and typed into by the messages the window system hands over, one at a time.
    ''' </summary>
    Public Sub TypeValue(ByVal text As String)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim view As Control = CType(GetType(PropertyGrid).GetField("property_grid_view", flags).GetValue(Controls(Skins).OfType(Of PropertyGrid)().First()), Control)
        Dim editor As Control = CType(view.GetType().GetField("grid_textbox", flags).GetValue(view), Control)
        Dim box As Control = CType(editor.GetType().GetField("textbox", flags).GetValue(editor), Control)
        Dim send As Action(Of Control, Integer, Integer, Integer) = Sub(c, m, w, l)
                                                                       Post(c, m, w, l)
                                                                       Application.DoEvents()
                                                                   End Sub
        ' Mono's grid hides the row's text box once it refused a value, until a row is selected
        ' again: the category row above is clicked, then the row. The value is clicked on the text box.
        If Not editor.Visible Then
            Dim row As Integer = CInt(view.GetType().GetField("row_height", flags).GetValue(view))
            For Each y As Integer In New Integer() {row \ 2, row + row \ 2}
                send(view, &H201, 1, (y << 16) Or (view.Width - 20))
                send(view, &H202, 0, (y << 16) Or (view.Width - 20))
            Next
        End If
        send(box, &H201, 1, &H40004)
        send(box, &H202, 0, &H40004)
        send(box, &H100, Keys.End, 0)
        For Each c As Char In box.Text
            send(box, &H100, Keys.Back, 0)
        Next
        For Each c As Char In text
            send(box, &H102, AscW(c), 0)
        Next
        ' Return is a dialog key: the message loop hands it to the grid before the text box.
        Dim key As Message = Message.Create(box.Handle, &H100, New IntPtr(Keys.Return), IntPtr.Zero)
        box.PreProcessControlMessage(key)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A window message to the control through the window system's queue, as X11 hands over the mouse and keys.
    ''' </summary>
    Public Shared Sub Post(ByVal control As Control, ByVal message As Integer, ByVal wParam As Integer, ByVal lParam As Integer)
        Dim xplat As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
        Dim msg As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.Msg")
        xplat.GetMethod("PostMessage", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, New Type() {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing) _
            .Invoke(Nothing, New Object() {control.Handle, [Enum].ToObject(msg, message), New IntPtr(wParam), New IntPtr(lParam)})
    End Sub

#Region " Dialogs "

    Public Shared Function Controls(ByVal parent As Control) As IEnumerable(Of Control)
        Dim result As New List(Of Control)
        For Each c As Control In parent.Controls
            result.Add(c)
            result.AddRange(Controls(c))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Answers the next shown window that pick chooses (the modal dialog a click opens).
    ''' </summary>
    Public Shared Sub Answer(ByVal pick As Func(Of Form, Boolean), ByVal reply As Action(Of Form))
        Dim timer As New Timer()
        timer.Interval = 50
        AddHandler timer.Tick, Sub(sender As Object, e As EventArgs)
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       If f.Visible AndAlso pick(f) Then
                                           timer.Stop()
                                           timer.Dispose()
                                           reply(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Types the file name into the next open or save dialog and presses its button.
    ''' </summary>
    Public Shared Sub AnswerFile(ByVal path As String)
        ' Mono's dialog lists the folder on a worker thread that calls back into the dialog: it is
        ' answered once that worker has finished, not closed under it.
        Dim shown As Diagnostics.Stopwatch = Nothing
        Answer(Function(f)
                   If f.GetType().Name <> "DialogForm" Then Return False
                   If shown Is Nothing Then shown = Diagnostics.Stopwatch.StartNew()
                   Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
                   Dim dialog As Object = f.GetType().GetField("owner", flags).GetValue(f)
                   Dim view As Object = GetType(FileDialog).GetField("mwfFileView", flags).GetValue(dialog)
                   Dim vfs As Object = view.GetType().GetField("vfs", flags).GetValue(view)
                   Dim worker As Threading.Thread = CType(vfs.GetType().GetField("worker", flags).GetValue(vfs), Threading.Thread)
                   Return shown.ElapsedMilliseconds > 300 AndAlso (worker Is Nothing OrElse Not worker.IsAlive)
               End Function,
               Sub(f)
                   Dim name As ComboBox = Controls(f).OfType(Of ComboBox)().Last(Function(c) c.GetType() Is GetType(ComboBox))
                   Dim button As Button = Controls(f).OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save")
                   name.Text = path
                   button.PerformClick()
               End Sub)
    End Sub

    ''' <summary>
    ''' Presses OK on the next message box; the list receives its text (Mono's message box form).
    ''' </summary>
    Public Shared Function AnswerMessage() As List(Of String)
        Dim captions As New List(Of String)
        Answer(Function(f) f.GetType().Name = "MessageBoxForm",
               Sub(f)
                   captions.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                   Controls(f).OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
               End Sub)
        Return captions
    End Function

    ''' <summary>
    ''' In the catalogue dialog: opens the category, clicks the template (its first skin is
    ''' chosen) and presses OK.
    ''' </summary>
    Public Shared Sub AnswerSelector(ByVal category As String, ByVal template As String)
        Answer(Function(f) f.Text = "Select an application",
               Sub(f)
                   Dim panel As BaseItem = Controls(f).OfType(Of SideBar)().First().Panels.Cast(Of BaseItem)().First(Function(p) p.Text = category)
                   panel.RaiseClick()
                   panel.SubItems.Cast(Of BaseItem)().First(Function(b) b.Text = template).RaiseClick()
                   Controls(f).OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
               End Sub)
    End Sub

#End Region

    ''' <summary>
    ''' Points the program's catalogue settings at root (the settings FrmMain and CatalogueUpdater read).
    ''' </summary>
    Public Shared Sub UseCatalogue(ByVal root As String)
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        config.AppSettings.Settings("StdApplicationDB").Value = root
        config.AppSettings.Settings("CatalogueDir").Value = root
        config.Save()
        ConfigurationManager.RefreshSection("appSettings")
    End Sub

End Class
