using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using JALBERIOBacDocLib;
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
            // Read without a call to the window's thread, which may be waiting on the host's.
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
                // A press on the "..." part of the new row's server object cell, then the click.
                DataGridView grid = (DataGridView)_field(window, "dgvObjectBindings");
                int row = grid.Rows.Count - 1;
                DataGridViewCell cell = grid.Rows[row].Cells[2];
                cell.GetType().GetField("_clicked", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(cell, true);
                typeof(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { new DataGridViewCellEventArgs(2, row) });
                cell.GetType().GetField("_clicked", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(cell, false);
            });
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
        [Fact]
        public void ABindingMadeInThePluginIsDownloadedToTheControllerAndUploadedBack()
        {
            string previous = Directory.GetCurrentDirectory();
            MainWindowProbe probe = new MainWindowProbe();
            P2PPluginDriver driver = null;
            try
            {
                // The engine's P2P manager is one per process and keeps the first network manager it was
                // given, which an earlier window of this test process closed: start as a new process.
                typeof(IServicesManager).Assembly.GetType("JALBERIO.FXCommProBacNet.Engine.P2P.Compiler.P2PManager")
                    .GetField("_manager", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
                probe.Start();
                probe.OpenConnectionAndScan();
                driver = probe.OpenPeerToPeer(1001);
                Assert.NotNull(driver);
                string[] window = null;
                Assert.True(probe.PumpUntil(() => (window = driver.Window()) != null));
                Assert.Equal("FX15 (1)", window[1]);
                Assert.Contains("OBJ_ANALOG_VALUE:1", window);

                // Network > Add devices: FX07 is read and listed as a server. Bind on a client object makes a
                // row bound to that single server (auto-bind); its server object is picked.
                driver.AddDevice("FX07 (2)");
                Assert.True(probe.PumpUntil(() => driver.Window().Contains("server:FX07 (2)") && driver.Dialogs().Length == 0));
                driver.Bind("TempSetpoint");
                Assert.True(probe.PumpUntil(() => probe.ServicesManager().P2PManager.Bindings.Count == 1));
                Assert.Contains(driver.Window(), l => l.StartsWith("binding:TempSetpoint (1),FX07 (2),SupplyTemp (1),"));

                // Network > Download: the table compiled from the bindings goes to the controller's P2P table
                // object; the plug-in reports it and asks whether to close (No).
                byte[] compiled = probe.ServicesManager().P2PManager.Compile();
                driver.Click("menuItemDownload", DialogResult.OK, DialogResult.No);
                Assert.True(probe.PumpUntil(() => driver.Answered().Length == 2));
                Assert.Equal(new[] { "Success", string.Empty }, driver.Answered());
                Assert.Equal(compiled, BacDocNetwork.Current.FindDevice(1001).GetFile((1023 << 22) | 1));

                // Network > Upload: the table read back from the controller gives the same binding.
                driver.Click("menuItemUpload", DialogResult.OK);
                Assert.True(probe.PumpUntil(() => driver.Answered().Length == 1));
                Assert.Equal(new[] { "Success" }, driver.Answered());
                Assert.Equal(compiled, probe.ServicesManager().P2PManager.Compile());
                Assert.Contains(driver.Window(), l => l.StartsWith("binding:TempSetpoint (1),FX07 (2),SupplyTemp (1),"));

                // File > Close, Yes: the plug-in closes and tells the program.
                driver.Click("menuItemClose", DialogResult.Yes);
                Assert.True(probe.PumpUntil(() => !probe.PeerToPeerOpen()));
                Assert.True(probe.Exit());
            }
            finally
            {
                if (driver != null && probe.PeerToPeerOpen())
                {
                    driver.CloseAll();
                    probe.PumpUntil(() => !probe.PeerToPeerOpen());
                    probe.Exit();
                }
                Directory.SetCurrentDirectory(previous);
            }
        }
    }
}
