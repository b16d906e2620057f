using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Drawing;
using JALBERIOBacDocLib;
using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.UI.Application.Network;
using Xunit;

namespace BACnetUI.Tests
{
    /// <summary>
    /// Runs in the plug-in's domain, where its window lives: works the window as the user would,
    /// through its own thread.
    /// </summary>
    public class P2PPluginDriver : MarshalByRefObject
    {
        private static Form _window()
        {
            return Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "PluginForm");
        }

        private static object _field(object owner, string name)
        {
            return owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        /// <summary>The window's title and client, the nodes of its client profile, the servers and the binding rows; null while it is not shown.</summary>
        public string[] Window()
        {
            Form window = _window();
            if (window == null || !window.IsHandleCreated)
                return null;
            // Read without a call to the window's thread, which may be waiting on the host's: a list the
            // window changes meanwhile is read again.
            for (int attempt = 1; ; attempt++)
                try { return _lines(window); }
                catch (InvalidOperationException) when (attempt < 5) { System.Threading.Thread.Sleep(50); }
        }

        private static string[] _lines(Form window)
        {
            List<string> lines = new List<string> { window.Text, ((Label)_field(window, "lblClientName")).Text };
            foreach (TreeNode node in ((TreeView)_field(window, "tvClientProfile")).Nodes)
                foreach (TreeNode category in node.Nodes)
                    lines.Add(category.Text + ":" + category.Nodes.Count);
            foreach (ListViewItem server in ((ListView)_field(window, "lvServers")).Items)
                lines.Add("server:" + server.Text);
            foreach (DataGridViewRow row in ((DataGridView)_field(window, "dgvObjectBindings")).Rows)
                lines.Add("binding:" + string.Join(",", row.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.FormattedValue))));
            return lines.ToArray();
        }

        private readonly List<string> _answered = new List<string>();
        private readonly Queue<DialogResult> _answers = new Queue<DialogResult>();
        private System.Windows.Forms.Timer _timer;

        /// <summary>
        /// Clicks a menu item of the window and returns at once. A timer on the window's thread answers
        /// the dialogs that follow (the plug-in waits on them while the host's thread waits on the
        /// plug-in): message boxes in turn with the answers given, Add devices with the device asked, its
        /// progress form with Start and then OK, the server object picker with its first object.
        /// </summary>
        public void Click(string item, params DialogResult[] answers)
        {
            Form window = _window();
            object button = _field(window, item);
            _onWindowThread(window, answers, delegate { button.GetType().GetMethod("RaiseClick").Invoke(button, null); });
        }

        private string _server;
        private string _path;
        private readonly Dictionary<Form, DateTime> _fileDialogs = new Dictionary<Form, DateTime>();

        /// <summary>A menu item of the window that opens a file dialog, which gets the path.</summary>
        public void ClickFile(string item, string path, params DialogResult[] answers)
        {
            _path = path;
            Click(item, answers);
        }

        /// <summary>A menu item of the diagnostics window.</summary>
        public void ClickDiagnostics(string item, params DialogResult[] answers)
        {
            Form diagnostics = Application.OpenForms.Cast<Form>().First(f => f.GetType().Name == "FrmDiagnostics");
            object button = _field(diagnostics, item);
            _onWindowThread(_window(), answers, delegate { button.GetType().GetMethod("RaiseClick").Invoke(button, null); });
        }

        /// <summary>The rows of the diagnostics window, its cells as shown; null while it is not shown.</summary>
        public string[] Diagnostics()
        {
            Form diagnostics = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "FrmDiagnostics" && f.Visible);
            if (diagnostics == null)
                return null;
            return ((DataGridView)_field(diagnostics, "diagnosticsGrid")).Rows.Cast<DataGridViewRow>()
                .Select(row => string.Join("|", row.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)))).ToArray();
        }

        /// <summary>The dialogs open over the window (the window itself is shown modal by the plug-in).</summary>
        public string[] Dialogs()
        {
            return Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible && f.GetType().Name != "PluginForm").Select(f => f.GetType().Name).ToArray();
        }

        /// <summary>After a failed check: cancels the dialogs open over the window and closes it.</summary>
        public void CloseAll()
        {
            Form window = _window();
            if (window == null)
                return;
            window.BeginInvoke(new MethodInvoker(delegate
            {
                foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible && f != window).ToList())
                    dialog.DialogResult = DialogResult.Cancel;
                window.BeginInvoke(new MethodInvoker(window.Close));
            }));
        }

        /// <summary>Network > Add devices, with the device of that name.</summary>
        public void AddDevice(string name)
        {
            _server = name;
            Click("menuItemAddDevice");
        }

        /// <summary>The client profile's menu on the object of that name, Bind; then the row's server object button.</summary>
        public void Bind(string objectName)
        {
            Form window = _window();
            _onWindowThread(window, new DialogResult[0], delegate
            {
                object bindings = _field(window, "_bindingManager");
                TreeNode node = _nodes(((TreeView)_field(window, "tvClientProfile")).Nodes).First(n => n.Text == objectName);
                // The menu ObjectBindingManager._clientProfile_MouseUp builds for a right click on the node.
                Type menuType = bindings.GetType().Assembly.GetType("JALBERIO.FXCommProBACnet.UI.P2PPlugin.BindingContextMenu");
                object menu = Activator.CreateInstance(menuType, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null, new object[] { bindings, node }, null);
                ((ContextMenuStrip)menuType.BaseType.GetField("_menu", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(menu)).Items[0].PerformClick();
                DataGridView grid = (DataGridView)_field(window, "dgvObjectBindings");
                _press(grid, grid.Rows.Count - 1, 2);
            });
        }

        /// <summary>The last row's server device button, answered with the server of that name; then its server object button.</summary>
        public void PickServer(string server)
        {
            Form window = _window();
            _server = server;
            _onWindowThread(window, new DialogResult[0], delegate
            {
                DataGridView grid = (DataGridView)_field(window, "dgvObjectBindings");
                _press(grid, grid.Rows.Count - 1, 1);
                _press(grid, grid.Rows.Count - 1, 2);
            });
        }

        /// <summary>A double click on the last row's mode cell, as the mouse sends it to the grid.</summary>
        public void DoubleClickMode()
        {
            Form window = _window();
            _onWindowThread(window, new DialogResult[0], delegate
            {
                DataGridView grid = (DataGridView)_field(window, "dgvObjectBindings");
                Rectangle cell = grid.GetCellDisplayRectangle(3, grid.Rows.Count - 1, false);
                // Button down, up, double click, up.
                foreach (int message in new[] { 0x201, 0x202, 0x203, 0x202 })
                    _post(grid, message, message == 0x202 ? 0 : 1, (cell.Left + 10) | ((cell.Top + cell.Height / 2) << 16));
            });
        }

        /// <summary>The text of the grid's open cell editor; null while none is open.</summary>
        public string Editor()
        {
            DataGridView grid = (DataGridView)_field(_window(), "dgvObjectBindings");
            return grid.EditingControl != null && grid.EditingControl.Visible ? grid.EditingControl.Text : null;
        }

        /// <summary>Keys pressed in the grid's open cell editor.</summary>
        public void Press(params Keys[] keys)
        {
            Form window = _window();
            _onWindowThread(window, new DialogResult[0], delegate
            {
                foreach (Keys key in keys)
                    _post(((DataGridView)_field(window, "dgvObjectBindings")).EditingControl, 0x100, (int)key, 0);
            });
        }

        /// <summary>A window message to the control, through the window system's queue as the mouse and keys send theirs.</summary>
        private static void _post(Control control, int message, int wParam, int lParam)
        {
            Type xplatUI = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI");
            Type msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
            xplatUI.GetMethod("PostMessage", BindingFlags.NonPublic | BindingFlags.Static, null, new[] { typeof(IntPtr), msg, typeof(IntPtr), typeof(IntPtr) }, null)
                .Invoke(null, new object[] { control.Handle, Enum.ToObject(msg, message), (IntPtr)wParam, (IntPtr)lParam });
        }

        /// <summary>A press on the "..." part of a row's button cell, then the click.</summary>
        private static void _press(DataGridView grid, int row, int column)
        {
            DataGridViewCell cell = grid.Rows[row].Cells[column];
            cell.GetType().GetField("_clicked", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(cell, true);
            typeof(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { new DataGridViewCellEventArgs(column, row) });
            cell.GetType().GetField("_clicked", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(cell, false);
        }

        private static IEnumerable<TreeNode> _nodes(TreeNodeCollection nodes)
        {
            foreach (TreeNode node in nodes)
            {
                yield return node;
                foreach (TreeNode child in _nodes(node.Nodes))
                    yield return child;
            }
        }

        private void _onWindowThread(Form window, DialogResult[] answers, MethodInvoker action)
        {
            lock (_answered)
                _answered.Clear();
            window.BeginInvoke(new MethodInvoker(delegate
            {
                foreach (DialogResult answer in answers)
                    _answers.Enqueue(answer);
                if (_timer == null)
                {
                    _timer = new System.Windows.Forms.Timer();
                    _timer.Interval = 200;
                    _timer.Tick += delegate { _answerDialog(); };
                    _timer.Start();
                }
                action();
            }));
        }

        private void _answerDialog()
        {
            Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible && f.DialogResult == DialogResult.None);
            if (dialog == null)
                return;
            switch (dialog.GetType().Name)
            {
                case "MessageBoxForm":
                    if (_answers.Count == 0)
                        return;
                    lock (_answered)
                        _answered.Add(dialog.Text);
                    dialog.DialogResult = _answers.Dequeue();
                    break;
                case "FrmNetwork":
                    foreach (ListViewItem device in ((ListView)_field(dialog, "_lvNetwork")).Items)
                        device.Checked = device.Text == _server;
                    ((Button)_field(dialog, "_btnOK")).PerformClick();
                    break;
                case "FrmMultipleProgress":
                    Button ok = (Button)_field(dialog, "btOk");
                    if (ok.Enabled)
                        ok.PerformClick();
                    break;
                case "DialogForm":
                    MainWindowProbe.AnswerFileDialog(_fileDialogs, dialog, _path);
                    break;
                case "FrmSelectServerDevice":
                    foreach (ListViewItem server in ((ListView)_field(dialog, "_lvServers")).Items)
                        server.Selected = server.Text == _server;
                    ((Button)_field(dialog, "_btnOK")).PerformClick();
                    break;
                case "FrmSelectServerObject":
                    TreeView profile = (TreeView)_field(dialog, "_tvServerProfile");
                    profile.SelectedNode = _nodes(profile.Nodes).First(n => n.GetType().Name == "BindableTreeNode");
                    ((Button)_field(dialog, "_btnOK")).PerformClick();
                    break;
            }
        }

        /// <summary>The titles of the message boxes answered since the last click.</summary>
        public string[] Answered()
        {
            lock (_answered)
                return _answered.ToArray();
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }

    public partial class MainWindowProbe
    {
        private static readonly FieldInfo _defaultDomain = typeof(AppDomain).GetField("default_domain", BindingFlags.NonPublic | BindingFlags.Static);

        /// <summary>
        /// Controller menu > Peer to peer: the plug-in opens in its own domain; gives the driver of its window.
        /// The plug-in's domain is set up as the default domain is, which in the program is the program's own:
        /// this test domain plays it (its base is the program folder, its configuration has the program's
        /// binding redirect), as the runner's default domain has neither.
        /// </summary>
        public P2PPluginDriver OpenPeerToPeer(int deviceId)
        {
            object defaultDomain = _defaultDomain.GetValue(null);
            _defaultDomain.SetValue(null, AppDomain.CurrentDomain);
            try
            {
                ClickControllerMenu(deviceId, "Peer to peer");
                object provider = _field(_field(_form, "_uiNetworkManager"), "_provider");
                for (int i = 0; i < 500; i++)
                {
                    _pump(1);
                    AppDomain domain = (AppDomain)_field(provider, "_pluginAppDomain");
                    if (domain != null)
                        return (P2PPluginDriver)domain.CreateInstanceFromAndUnwrap(typeof(P2PPluginDriver).Assembly.Location, typeof(P2PPluginDriver).FullName);
                }
                return null;
            }
            finally
            {
                _defaultDomain.SetValue(null, defaultDomain);
            }
        }

        /// <summary>Keeps this window responsive while the plug-in works, until the check holds (at most a minute).</summary>
        public bool PumpUntil(Func<bool> done)
        {
            for (int i = 0; i < 3000; i++)
            {
                if (done())
                    return true;
                _pump(1);
            }
            return false;
        }

        public bool PeerToPeerOpen()
        {
            return ((UINetworkManager)_field(_form, "_uiNetworkManager")).IsP2PPluginOpen;
        }

        public IServicesManager ServicesManager()
        {
            return (IServicesManager)_field(_field(_form, "_uiNetworkManager"), "_servicesManager");
        }
    }

    public class P2PTests
    {
        /// <summary>
        /// Starts the program, scans, opens the plug-in on the FX15 and, as the user does, adds the FX07
        /// (Network > Add devices) and binds TempSetpoint from the client profile's menu: the row is bound
        /// to the single server (auto-bind), its server object picked. Then runs the test, which gives the
        /// driver of the plug-in window open at its end, and closes the plug-in and the program.
        /// </summary>
        private static void _run(Func<MainWindowProbe, P2PPluginDriver, P2PPluginDriver> test)
        {
            string previous = Directory.GetCurrentDirectory();
            MainWindowProbe probe = new MainWindowProbe();
            P2PPluginDriver driver = _current = null;
            try
            {
                // The engine's P2P manager is one per process and keeps the first network manager it was
                // given, which an earlier window of this test process closed: start as a new process.
                typeof(IServicesManager).Assembly.GetType("JALBERIO.FXCommProBacNet.Engine.P2P.Compiler.P2PManager")
                    .GetField("_manager", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
                probe.Start();
                probe.OpenConnectionAndScan();
                driver = _open(probe);
                Assert.Equal("FX15 (1)", driver.Window()[1]);
                Assert.Contains("AV:1", driver.Window());

                driver.AddDevice("FX07 (2)");
                Assert.True(probe.PumpUntil(() => driver.Window().Contains("server:FX07 (2)") && driver.Dialogs().Length == 0));
                driver.Bind("TempSetpoint");
                // The binding's row is shown after the binding is made: wait for both.
                Assert.True(probe.PumpUntil(() => probe.ServicesManager().P2PManager.Bindings.Count == 1
                    && driver.Window().Any(l => l.StartsWith("binding:TempSetpoint (1),FX07 (2),SupplyTemp (1),"))));

                driver = test(probe, driver);

                // File > Close, Yes: the plug-in closes and tells the program; its window is gone from the screen.
                string title = driver.Window()[0];
                driver.Click("menuItemClose", DialogResult.Yes);
                Assert.True(probe.PumpUntil(() => !probe.PeerToPeerOpen()));
                Assert.DoesNotContain(title, _screenWindows());
                Assert.True(probe.Exit());
            }
            finally
            {
                if (_current != null && probe.PeerToPeerOpen())
                {
                    _current.CloseAll();
                    probe.PumpUntil(() => !probe.PeerToPeerOpen());
                    probe.Exit();
                }
                BacDocNetwork.Current.FindDevice(1002).Online = true;
                Directory.SetCurrentDirectory(previous);
            }
        }

        /// <summary>
        /// The titles of the windows on the screen, as another X client (xdotool) reads them: a window closing
        /// meanwhile would give an X error in this process, where the X error handler is the plug-in domain's
        /// (its Windows Forms set it last), and one that reaches it while that domain unloads or after ends the process.
        /// </summary>
        private static string[] _screenWindows()
        {
            using (System.Diagnostics.Process x = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("xdotool", "search --name . getwindowname %@") { UseShellExecute = false, RedirectStandardOutput = true }))
            {
                string[] titles = x.StandardOutput.ReadToEnd().Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
                x.WaitForExit();
                return titles;
            }
        }

        /// <summary>The driver of the plug-in window open last.</summary>
        private static P2PPluginDriver _current;

        /// <summary>Controller menu > Peer to peer on the FX15; the driver once the window is shown.</summary>
        private static P2PPluginDriver _open(MainWindowProbe probe)
        {
            P2PPluginDriver driver = _current = probe.OpenPeerToPeer(1001);
            Assert.NotNull(driver);
            Assert.True(probe.PumpUntil(() => driver.Window() != null));
            return driver;
        }

        [Fact]
        public void ABindingMadeInThePluginIsDownloadedToTheControllerAndUploadedBack()
        {
            _run((probe, driver) =>
            {
                // The new row shows the mode its binding has; a double click on the mode cell opens its
                // combo on that mode, Down picks Pull and Enter saves it to the binding.
                Assert.Contains("binding:TempSetpoint (1),FX07 (2),SupplyTemp (1),Push,16", driver.Window());
                driver.DoubleClickMode();
                Assert.True(probe.PumpUntil(() => driver.Editor() != null));
                Assert.Equal("Push", driver.Editor());
                driver.Press(Keys.Down);
                Assert.True(probe.PumpUntil(() => driver.Editor() == "Pull"));
                driver.Press(Keys.Enter);
                Assert.True(probe.PumpUntil(() => driver.Editor() == null));
                Assert.Equal(eP2PDirection.Pull, probe.ServicesManager().P2PManager.Bindings[0].P2PDirection);

                // Network > Download: the table compiled from the bindings goes to the controller's P2P table
                // object; the plug-in reports it and asks whether to close (No).
                byte[] compiled = probe.ServicesManager().P2PManager.Compile();
                // The header's table id folds the client object's identifier (AV 1: 00 80 00 01) into 01 80.
                Assert.Equal(new byte[] { 0x01, 0x80 }, compiled.Skip(4).Take(2).ToArray());
                driver.Click("menuItemDownload", DialogResult.OK, DialogResult.No);
                Assert.True(probe.PumpUntil(() => driver.Answered().Length == 2));
                Assert.Equal(new[] { "Success", string.Empty }, driver.Answered());
                Assert.Equal(compiled, BacDocNetwork.Current.FindDevice(1001).GetFile((1023 << 22) | 1));

                // Network > Upload: the table read back from the controller gives the same binding.
                driver.Click("menuItemUpload", DialogResult.OK);
                Assert.True(probe.PumpUntil(() => driver.Answered().Length == 1));
                Assert.Equal(new[] { "Success" }, driver.Answered());
                Assert.Equal(compiled, probe.ServicesManager().P2PManager.Compile());
                Assert.Contains("binding:TempSetpoint (1),FX07 (2),SupplyTemp (1),Pull,16", driver.Window());
                return driver;
            });
        }

        [Fact]
        public void BindingsSavedToAP2PFileAreRestoredByOpenInTheReopenedPluginAndReported()
        {
            string folder = Path.Combine(Path.GetTempPath(), "b19-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                _run((probe, driver) =>
                {
                    // With a second server added, Bind on FanEnable leaves the row without a server
                    // (auto-bind takes a single server only); its server button offers both, FX07 is picked.
                    driver.AddDevice("Device (3)");
                    Assert.True(probe.PumpUntil(() => driver.Window().Count(l => l.StartsWith("server:")) == 2 && driver.Dialogs().Length == 0));
                    driver.Bind("FanEnable");
                    Assert.True(probe.PumpUntil(() => driver.Window().Any(l => l.StartsWith("binding:FanEnable")) && driver.Dialogs().Length == 0));
                    Assert.Single(probe.ServicesManager().P2PManager.Bindings);
                    // The row shows Push, a new row's mode, before its server object: the binding made then is Push.
                    Assert.Contains("binding:FanEnable (1),,,Push,", string.Join("\n", driver.Window()));
                    driver.PickServer("FX07 (2)");
                    Assert.True(probe.PumpUntil(() => probe.ServicesManager().P2PManager.Bindings.Count == 2 && driver.Dialogs().Length == 0));
                    Assert.Contains(driver.Window(), l => l.StartsWith("binding:FanEnable (1),FX07 (2),FanEnable (1),"));

                    // File > Save: the compiled table, one byte a line.
                    byte[] compiled = probe.ServicesManager().P2PManager.Compile();
                    string table = Path.Combine(folder, "AHU.p2p");
                    driver.ClickFile("menuItemSave", table);
                    string[] lines = new string[0];
                    Assert.True(probe.PumpUntil(() => File.Exists(table) && (lines = File.ReadAllLines(table)).Length > 0 && driver.Dialogs().Length == 0));
                    Assert.Equal(compiled.Select(b => b.ToString()).ToArray(), lines);

                    // File > Close, Yes, and Peer to peer again: the plug-in starts without bindings.
                    driver.Click("menuItemClose", DialogResult.Yes);
                    Assert.True(probe.PumpUntil(() => !probe.PeerToPeerOpen()));
                    Assert.Empty(probe.ServicesManager().P2PManager.Bindings);
                    driver = _open(probe);
                    Assert.Contains("server:FX07 (2)", driver.Window());
                    Assert.DoesNotContain(driver.Window(), l => l.StartsWith("binding:"));

                    // File > Open the .p2p: the bindings are back in the grid and in the table.
                    driver.ClickFile("menuItemOpen", table);
                    Assert.True(probe.PumpUntil(() => driver.Window().Count(l => l.StartsWith("binding:")) == 2 && driver.Dialogs().Length == 0));
                    Assert.Contains(driver.Window(), l => l.StartsWith("binding:TempSetpoint (1),FX07 (2),SupplyTemp (1),"));
                    Assert.Contains(driver.Window(), l => l.StartsWith("binding:FanEnable (1),FX07 (2),FanEnable (1),"));
                    Assert.Equal(compiled, probe.ServicesManager().P2PManager.Compile());

                    // File > Save report: the table's header and its bindings.
                    string report = Path.Combine(folder, "AHU.csv");
                    driver.ClickFile("menuItemReport", report);
                    Assert.True(probe.PumpUntil(() => File.Exists(report) && (lines = File.ReadAllLines(report)).Length > 0 && driver.Dialogs().Length == 0));
                    Assert.Equal(8, lines.Length);
                    Assert.Equal("2;0;3;" + ((compiled[4] << 8) | compiled[5]), lines[1]);
                    Assert.StartsWith("FX15 (1) [1];TempSetpoint [1];", lines[6]);
                    Assert.Contains(";FX07 (2) [2];SupplyTemp [1];", lines[6]);
                    Assert.StartsWith("FX15 (1) [1];FanEnable [1];", lines[7]);
                    Assert.Contains(";FX07 (2) [2];FanEnable [1];BV;Push;", lines[7]);
                    Assert.All(lines.Skip(6), l => Assert.EndsWith(";16", l));
                    return driver;
                });
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void DiagnosticsUploadedFromTheControllerShowHowItsBindingsRan()
        {
            _run((probe, driver) =>
            {
                driver.Click("menuItemDownload", DialogResult.OK, DialogResult.No);
                Assert.True(probe.PumpUntil(() => driver.Answered().Length == 2));

                // The server is offline while the controller runs its table: Network > Upload diagnostics
                // shows the binding offline, unanswered, with the time of its failure.
                BacDocNetwork.Current.FindDevice(1002).Online = false;
                DateTime before = DateTime.Now.AddSeconds(-1);
                driver.Click("menuItemDiagnostics");
                string[] rows = null;
                Assert.True(probe.PumpUntil(() => (rows = driver.Diagnostics()) != null && rows.Length > 0));
                DateTime after = DateTime.Now;
                Assert.Single(rows);
                string[] cells = rows[0].Split('|');
                Assert.Equal(new[] { "Offline", "Waiting for a response" }, cells.Skip(4).Take(2));
                DateTime failure = DateTime.Parse(cells[6]);
                Assert.InRange(failure, before, after);
                Assert.Equal(new[] { "No answer", "", "", "1" }, cells.Skip(7));

                // Back online: the next upload shows it pushing, the last failure kept.
                BacDocNetwork.Current.FindDevice(1002).Online = true;
                driver.Click("menuItemDiagnostics");
                Assert.True(probe.PumpUntil(() => (rows = driver.Diagnostics()) != null && rows.Any(r => r.Contains("|Idle|"))));
                Assert.Single(rows);
                cells = rows[0].Split('|');
                Assert.Equal(new[] { "Push", "Idle" }, cells.Skip(4).Take(2));
                Assert.Equal(failure, DateTime.Parse(cells[6]));
                Assert.Equal(new[] { "No answer", "", "", "1" }, cells.Skip(7));

                // Its File > Close, Yes.
                driver.ClickDiagnostics("menuItemExit", DialogResult.Yes);
                Assert.True(probe.PumpUntil(() => driver.Diagnostics() == null && driver.Dialogs().Length == 0));
                return driver;
            });
        }
    }
}
