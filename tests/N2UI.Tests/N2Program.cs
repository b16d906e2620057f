using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.FXCommProN2.UI;
using N2Bus;
using Xunit;

// Every test drives the one main window on the stand-in's port: run them one after the other.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace N2UI.Tests
{
    [CollectionDefinition("N2 program")]
    public class N2ProgramCollection : ICollectionFixture<N2Program>
    {
    }

    /// <summary>
    /// FX CommPro N2 as Program.Main starts it (MainUI in a message loop on its own thread), beside
    /// the N2 bus stand-in (FX15 at 1, FX VMA at 2, third-party device at 3). Dialogs the handlers
    /// open are answered by the test's responders, as a user would fill them in.
    /// </summary>
    public class N2Program : IDisposable
    {
        public readonly N2BusStandIn Bus;
        public MainUI Main;
        private readonly List<KeyValuePair<Func<Form, bool>, Action<Form>>> _responders = new List<KeyValuePair<Func<Form, bool>, Action<Form>>>();
        private Thread _ui;
        public readonly List<string> Messages = new List<string>();
        public readonly List<Exception> Errors = new List<Exception>();
        private bool _scanned;

        public N2Program()
        {
            if (System.Environment.GetEnvironmentVariable("N2UI_TRACE") != null)
                AppDomain.CurrentDomain.FirstChanceException += (s, e) => { System.Console.WriteLine("FIRST: " + e.Exception.GetType().Name + " " + e.Exception.Message + "\n" + e.Exception.StackTrace); };
            Bus = new N2BusStandIn(N2BusModel.CreateDefault());
            ManualResetEvent shown = new ManualResetEvent(false);
            _ui = new Thread(() =>
            {
                Application.ThreadException += (s, e) => { Errors.Add(e.Exception); if (System.Environment.GetEnvironmentVariable("N2UI_TRACE") != null) System.Console.WriteLine(e.Exception); };
                // Program.Main reads the plug-ins of Config\LocalSettings.xml beside the program
                // (Application.StartupPath, in the runner the runner's folder): the entry of bin/Config.
                typeof(PluginManager).GetField("_AvailablePlugins", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null,
                    new List<PluginDataInfo> { new PluginDataInfo("FX VMA Box Flow Test", "JALBERIO.FXCommProN2.FxVMAPlugin.dll", "FxVMAPlugin.ico") });
                Main = new MainUI();
                Main.Shown += (s, e) => shown.Set();
                System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
                timer.Interval = 100;
                timer.Tick += (s, e) => _answer();
                timer.Start();
                Application.Run(Main);
            });
            _ui.SetApartmentState(ApartmentState.STA);
            _ui.IsBackground = true;
            _ui.Start();
            Assert.True(shown.WaitOne(60000));
            Assert.True(WaitFor(() => Get<object>("_client") != null && Get<object>("_installedInterfaces") != null, 30));
            if (System.Environment.GetEnvironmentVariable("N2UI_TRACE") != null)
            {
                JALBERIO.FXCommProN2.Client.IN2Client c = Get<JALBERIO.FXCommProN2.Client.IN2Client>("_client");
                c.AddedDevicesEvent += (s, e) => System.Console.WriteLine("ADDED " + e.Devices.Count + " thread " + Thread.CurrentThread.ManagedThreadId);
                c.OperationResultEvent += (s, e) => System.Console.WriteLine("RESULT " + e.ProcedureType + " " + e.Result + " thread " + Thread.CurrentThread.ManagedThreadId);
            }
        }

        /// <summary>The next open dialog of type T is handed to the action (on the UI thread).</summary>
        public void Answer<T>(Action<T> action) where T : Form
        {
            lock (_responders)
                _responders.Add(new KeyValuePair<Func<Form, bool>, Action<Form>>(f => f is T, f => action((T)f)));
        }

        /// <summary>The next open dialog of the named type (one the tests cannot name: internal) is handed to the action.</summary>
        public void Answer(string typeName, Action<Form> action)
        {
            lock (_responders)
                _responders.Add(new KeyValuePair<Func<Form, bool>, Action<Form>>(f => f.GetType().Name == typeName, action));
        }

        /// <summary>The next message box is answered with the result (its text is kept in Messages).</summary>
        public void AnswerMessageBox(DialogResult result)
        {
            lock (_responders)
                _responders.Add(new KeyValuePair<Func<Form, bool>, Action<Form>>(f => f.GetType().Name.Contains("MessageBox"),
                    f => { Messages.Add(f.Text + ": " + _text(f)); f.DialogResult = result; }));
        }

        /// <summary>
        /// The next file dialog (Mono's DialogForm) gets the path typed in and Open/Save pressed,
        /// once its folder listing is done.
        /// </summary>
        public void AnswerFileDialog(string path)
        {
            System.Diagnostics.Stopwatch shown = null;
            BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic;
            lock (_responders)
                _responders.Add(new KeyValuePair<Func<Form, bool>, Action<Form>>(f =>
                {
                    if (f.GetType().Name != "DialogForm")
                        return false;
                    if (shown == null)
                        shown = System.Diagnostics.Stopwatch.StartNew();
                    object dialog = f.GetType().GetField("owner", flags).GetValue(f);
                    if (!(dialog is FileDialog))
                        return false;
                    object view = typeof(FileDialog).GetField("mwfFileView", flags).GetValue(dialog);
                    object vfs = view.GetType().GetField("vfs", flags).GetValue(view);
                    Thread worker = (Thread)vfs.GetType().GetField("worker", flags).GetValue(vfs);
                    if (shown.ElapsedMilliseconds < 300 || (worker != null && worker.IsAlive))
                        return false;
                    // The dialog checks the folder it shows: it is first taken to the file's folder.
                    string folder = System.IO.Path.GetDirectoryName(path);
                    if ((string)view.GetType().GetProperty("CurrentRealFolder").GetValue(view) == folder)
                        return true;
                    view.GetType().GetMethod("ChangeDirectory", new[] { typeof(object), typeof(string) }).Invoke(view, new object[] { null, folder });
                    shown.Restart();
                    return false;
                }, f =>
                {
                    List<Control> all = _all(f);
                    all.FindLast(c => c.GetType() == typeof(ComboBox)).Text = path;
                    ((Button)all.Find(c => c is Button && (c.Text == "Open" || c.Text == "Save"))).PerformClick();
                }));
        }

        /// <summary>The next folder dialog gets the folder chosen and OK pressed.</summary>
        public void AnswerFolderDialog(string folder)
        {
            lock (_responders)
                _responders.Add(new KeyValuePair<Func<Form, bool>, Action<Form>>(
                    f => f.GetType().Name == "DialogForm" && f.GetType().GetField("owner", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(f) is FolderBrowserDialog,
                    f =>
                    {
                        ((FolderBrowserDialog)f.GetType().GetField("owner", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(f)).SelectedPath = folder;
                        f.DialogResult = DialogResult.OK;
                    }));
        }

        private static List<Control> _all(Control parent)
        {
            List<Control> list = new List<Control>();
            foreach (Control child in parent.Controls)
            {
                list.Add(child);
                list.AddRange(_all(child));
            }
            return list;
        }

        private void _answer()
        {
            foreach (Form form in new List<Form>(Application.OpenForms.Count > 0 ? _forms() : new List<Form>()))
            {
                if (!form.Visible || form == Main)
                    continue;
                if (System.Environment.GetEnvironmentVariable("N2UI_TRACE") != null)
                    System.Console.WriteLine("open: " + form.GetType().Name + " " + _text(form) + " devices=" + DeviceItems().Count + " client=" + ((JALBERIO.FXCommProN2.Client.IN2Client)Get<object>("_client")).Devices.Count);
                Action<Form> action = null;
                lock (_responders)
                {
                    int i = _responders.FindIndex(r => r.Key(form));
                    if (i >= 0)
                    {
                        action = _responders[i].Value;
                        _responders.RemoveAt(i);
                    }
                }
                if (action != null)
                {
                    // Outside the timer's tick, so that the boxes the answer opens get answered too.
                    Main.BeginInvoke(new Action(() =>
                    {
                        try
                        {
                            action(form);
                        }
                        catch (Exception e)
                        {
                            Errors.Add(e);
                            if (System.Environment.GetEnvironmentVariable("N2UI_TRACE") != null)
                                System.Console.WriteLine(e);
                        }
                    }));
                    return;
                }
                if (form.GetType().Name.Contains("MessageBox"))
                {
                    Messages.Add(form.Text + ": " + _text(form));
                    form.Close();
                    return;
                }
            }
        }

        private static List<Form> _forms()
        {
            List<Form> forms = new List<Form>();
            foreach (Form f in Application.OpenForms)
                forms.Add(f);
            return forms;
        }

        private static string _text(Control control)
        {
            // Mono's message box draws its text: it is kept in a field.
            FieldInfo box = control.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
            string text = box != null ? (string)box.GetValue(control) : control.Text;
            foreach (Control child in control.Controls)
                text += " " + _text(child);
            return text;
        }

        /// <summary>Runs the action on the UI thread and waits for it (dialogs it opens are answered meanwhile).</summary>
        public void Run(Action action)
        {
            IAsyncResult r = Main.BeginInvoke(action);
            Assert.True(WaitFor(() => r.IsCompleted, 120, false));
            Main.EndInvoke(r);
        }

        public T Call<T>(string method, params object[] args)
        {
            T result = default(T);
            Run(() => result = (T)typeof(MainUI).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Main, args));
            return result;
        }

        public void Call(string method, params object[] args)
        {
            Call<object>(method, args);
        }

        /// <summary>
        /// The menu bar's menu that holds the item (named as the program names it: its key or a plug-in's
        /// assembly) clicked open, then the item clicked, which must be enabled and shown.
        /// </summary>
        public void Click(string item)
        {
            Run(() =>
            {
                FieldInfo view = typeof(BaseItem).GetField("m_View", BindingFlags.Instance | BindingFlags.NonPublic);
                ButtonItem menu = Get<List<ButtonItem>>("_MenuBar").First(m => m.SubItems.Cast<BaseItem>().Any(i => i.Name == "_mnuBar" + item));
                ((ToolStripItem)view.GetValue(menu)).PerformClick();
                ToolStripItem click = (ToolStripItem)view.GetValue(menu.SubItems.Cast<BaseItem>().First(i => i.Name == "_mnuBar" + item));
                Assert.True(click.Enabled && click.Available, item);
                click.PerformClick();
            });
        }

        /// <summary>
        /// Right click on the device (selected as a click does): the menu UINetworkManager._HandleContextMenu
        /// builds for the selection (it shows it at the cursor and keeps no reference), then its item of that
        /// name clicked, which must be enabled and shown.
        /// </summary>
        public void DeviceMenu(string n2Address, string item)
        {
            Select(n2Address);
            object network = Get<object>("_UINetMngr");
            _clickMenu("DeviceCommProContextMenu", item, Get<object>(network, "_rsM"), _callback(network, "_HandleCtxMenuSelectedOperation"),
                network.GetType().GetProperty("SelectedDevices").GetValue(network), Get<bool>(network, "_enableIomAppDownload"),
                Get<bool>(network, "_bMultiDeviceSupported"), Get<JALBERIO.FXCommProN2.Client.IN2Client>(network, "_client").ConnectionType, Get<object>(network, "_uiWatchTemplateMngr"));
        }

        /// <summary>
        /// Right click on the node of the profile tree (selected as a click does), as
        /// UIProfileManager.TreeViewInsidePage_MouseDown handles it: a point gets the menu of its tab, the
        /// device or a group the grouping menu; then the menu's item of that name (or text) clicked, which
        /// must be enabled and shown.
        /// </summary>
        public void ProfileMenu(TreeNode node, string item)
        {
            object profile = Get<object>("_UIProfMngr");
            Run(() => node.TreeView.SelectedNode = node);
            object rsM = Get<object>(profile, "_rsM");
            if (!(node is N2TreeNodeItem))
            {
                object menu = Get<object>(profile, "_ctxMenu");
                Run(() => menu.GetType().GetMethod("ShowCheckingItem").Invoke(menu, new object[] { Get<object>(profile, "_currentViewMode"),
                    Get<object>(profile, "_uiWatchTemplateMngr"), Get<object>(profile, "_DevAddress") }));
                _clickMenu(menu, item);
            }
            else if (node.TreeView == Get<TreeView>(profile, "_tvN2Points"))
                _clickMenu("ProfileN2PointsCommProContextMenu", item, rsM, Get<object>(profile, "_uiWatchTemplateMngr"),
                    _callback(profile, "HandleCtxMenuSelectedOperation"), ((N2TreeNodeItem)node).N2Point);
            else
                _clickMenu("ProfileCustomPointsCommProContextMenu", item, rsM, _callback(profile, "HandleCtxMenuSelectedOperation"), ((N2TreeNodeItem)node).N2Point);
        }

        private static Delegate _callback(object target, string method)
        {
            Type callback = typeof(MainUI).Assembly.GetType("JALBERIO.FXCommProN2.UI.CommProContextMenu+SelectedOperationCallBack");
            return Delegate.CreateDelegate(callback, target, target.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic));
        }

        private void _clickMenu(string menuClass, string item, params object[] args)
        {
            object menu = null;
            Run(() => menu = Activator.CreateInstance(typeof(MainUI).Assembly.GetType("JALBERIO.FXCommProN2.UI." + menuClass),
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, args, null));
            _clickMenu(menu, item);
        }

        private void _clickMenu(object menu, string item)
        {
            Run(() =>
            {
                ContextMenuStrip strip = Get<ContextMenuStrip>(menu, "_cxMenu");
                List<ToolStripItem> items = new List<ToolStripItem>();
                _flatten(strip.Items, items);
                ToolStripItem click = items.FirstOrDefault(i => i.Name == item || i.Text == item);
                Assert.True(click != null && click.Enabled && click.Available, item + " in " + string.Join(", ", items.Select(i => i.Name + "/" + i.Text)));
                strip.Close();
                click.PerformClick();
                // Mono leaves a menu closed before its item's click holding the keys: released as its dismissal does.
                typeof(ToolStrip).GetProperty("KeyboardActive", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(strip, false);
            });
        }

        private static void _flatten(ToolStripItemCollection items, List<ToolStripItem> all)
        {
            foreach (ToolStripItem i in items)
            {
                all.Add(i);
                if (i is ToolStripDropDownItem)
                    _flatten(((ToolStripDropDownItem)i).DropDownItems, all);
            }
        }

        /// <summary>A device operation as the device list's context menu hands it to the main window.</summary>
        public void Operate(eUIOperationType operation)
        {
            Call("_UINetMngr_PerformOperationEvent", Get<object>("_UINetMngr"), new UIOperationEventArgs(operation));
        }

        public T Get<T>(string field)
        {
            return Get<T>(Main, field);
        }

        public static T Get<T>(object owner, string field)
        {
            Type t = owner.GetType();
            FieldInfo f = null;
            while (f == null && t != null)
            {
                f = t.GetField(field, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
                t = t.BaseType;
            }
            return (T)f.GetValue(owner);
        }

        public bool WaitFor(Func<bool> condition, int seconds)
        {
            return WaitFor(condition, seconds, true);
        }

        private bool WaitFor(Func<bool> condition, int seconds, bool onUiThread)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (true)
            {
                bool done;
                if (onUiThread && Main != null && Main.IsHandleCreated)
                    done = (bool)Main.Invoke(condition);
                else
                    done = condition();
                if (done)
                    return true;
                if (DateTime.Now > end)
                    return false;
                Thread.Sleep(50);
            }
        }

        /// <summary>
        /// Connection > Open on the stand-in's port as an N2 connection, then the scan dialog the
        /// program opens on its own, answered with the range 1-3 (again: also when it was done before).
        /// </summary>
        public void ConnectAndScan(bool again = false)
        {
            if (_scanned && !again)
                return;
            Answer<FrmScan>(f =>
            {
                f.IsSingleAddress = false;
                f.StartAddress = 1;
                f.StopAddress = 3;
                ((Button)Find(f, "btOk")).PerformClick();
            });
            Open(0);
            Assert.True(WaitFor(() => DeviceItems().Count == 3, 60));
            _scanned = true;
        }

        /// <summary>Connection > Open on the stand-in's port, of the connection type at that index (0 N2, 1 direct).</summary>
        public void Open(int connectionType)
        {
            Answer<FrmOpenConn>(f =>
            {
                Get<ComboBox>(_all(f).OfType<ConnGroupBox>().First(), "_cbConnType").SelectedIndex = connectionType;
                ((Button)Find(f, "btConnect")).PerformClick();
            });
            Click("KEY_MNUBAR_CONNECTION_OPEN");
        }

        /// <summary>Connection > Close, confirmed; ConnectAndScan opens it again.</summary>
        public void CloseConnection()
        {
            AnswerMessageBox(DialogResult.Yes);
            Click("KEY_MNUBAR_CONNECTION_CLOSE");
            _scanned = false;
        }

        public List<DeviceListViewItem> DeviceItems()
        {
            return Items("_lvDeviceView");
        }

        /// <summary>The items of the device list ("_lvDeviceView") or of the sub-net list ("_lvSubnetView").</summary>
        public List<DeviceListViewItem> Items(string view)
        {
            List<DeviceListViewItem> items = new List<DeviceListViewItem>();
            foreach (ListViewItem item in Get<ListView>(Get<object>("_UINetMngr"), view).Items)
            {
                if (item is DeviceListViewItem)
                    items.Add((DeviceListViewItem)item);
            }
            return items;
        }

        /// <summary>
        /// Selects the device at the N2 address in the device list, or in the sub-net list (its tab
        /// brought to the front), as a click does.
        /// </summary>
        public void Select(string n2Address)
        {
            Run(() =>
            {
                bool inSubNet = Items("_lvSubnetView").Any(i => i.N2Device.N2Address == n2Address);
                foreach (DeviceListViewItem item in Items("_lvSubnetView"))
                    item.Selected = inSubNet && item.N2Device.N2Address == n2Address;
                foreach (DeviceListViewItem item in DeviceItems())
                    item.Selected = !inSubNet && item.N2Device.N2Address == n2Address;
                object tabs = Get<object>(Get<object>("_UINetMngr"), "_TabCtrl");
                tabs.GetType().GetProperty("SelectedTabIndex").SetValue(tabs, inSubNet ? 1 : 0);
            });
        }

        /// <summary>
        /// A left click on the device in the device or sub-net list (on no device: its corner), as X11
        /// delivers it to the list's items.
        /// </summary>
        public void ClickItem(string view, string n2Address)
        {
            Run(() =>
            {
                ListView list = Get<ListView>(Get<object>("_UINetMngr"), view);
                ListViewItem item = Items(view).FirstOrDefault(i => i.N2Device.N2Address == n2Address);
                Control items = Get<Control>(list, "item_control");
                System.Drawing.Point p = items.PointToClient(list.PointToScreen(item != null ? item.Bounds.Location : new System.Drawing.Point(list.ClientSize.Width - 10, list.ClientSize.Height - 10)));
                foreach (int message in new[] { 0x201, 0x202 })
                    Post(items, message, message == 0x201 ? 1 : 0, ((p.Y + 4) << 16) | (p.X + 4));
            });
        }

        /// <summary>A window message to the control, through the window system's queue as the mouse and keys send theirs.</summary>
        public static void Post(Control control, int message, int wParam, int lParam)
        {
            Type msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
            typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", BindingFlags.NonPublic | BindingFlags.Static, null,
                new[] { typeof(IntPtr), msg, typeof(IntPtr), typeof(IntPtr) }, null).Invoke(null, new object[] { control.Handle, Enum.ToObject(msg, message), (IntPtr)wParam, (IntPtr)lParam });
        }

        public static Control Find(Control parent, string name)
        {
            Control[] found = parent.Controls.Find(name, true);
            return found.Length > 0 ? found[0] : null;
        }

        public void Dispose()
        {
            // File > Exit, confirmed.
            AnswerMessageBox(DialogResult.Yes);
            Main.BeginInvoke(new Action(() => Main.Close()));
            _ui.Join(30000);
            Bus.Dispose();
        }
    }
}
