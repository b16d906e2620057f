using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using CommGalvoZoExpress;
using DevComponents.DotNetBar;
using JALBERIO.Network;
using JALBERIO.Network.LON;
using JALBERIO.Network.LON.LoomWrapper;
using JALBERIO.PlugIns.LON;
using JALBERIO.PlugIns.LON.Common;
using JALBERIO.PlugIns.LON.FXPlugIn;
using WelviLia;
using Xunit;

namespace LON.Tests
{
    /// <summary>
    /// The program as Main runs it: the engine started once (one per process, as the program is), its main
    /// window's message loop on its own thread, over the LON network stand-in in a fresh state file.
    /// </summary>
    public class LoaderFixture : IDisposable
    {
        public readonly string State = Path.Combine(Path.GetTempPath(), "LonTests_" + Guid.NewGuid().ToString("N") + ".xml");
        public Engine Engine;
        public Form Form;
        readonly Thread m_UiThread;
        readonly ManualResetEvent m_Ready = new ManualResetEvent(false);
        Exception m_StartError;

        public LoaderFixture()
        {
            Environment.SetEnvironmentVariable("LON_NETWORK_STATE", State);
            // the setup makes the user's folder for the service-pin files
            Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CommGalvoZoExpress"));
            // the program runs in its own folder: plug-ins and the plug-in manager DLL are found there
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            m_UiThread = new Thread(() =>
            {
                try
                {
                    // the catalog folder the program takes by default, LON\types beside its folder (the test runner,
                    // not the program, is the entry here)
                    AppSetting settings = new AppSetting();
                    settings.Update("CatalogPath", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "LON", "types"), true);
                    settings.Save();
                    Engine = new Engine();
                    Engine.Start();
                    Form = (Form)LonLoaderTests.Field(Engine, "MainForm");
                    Form.Load += delegate { m_Ready.Set(); };
                    Application.Run(Form);
                }
                catch (Exception ex) { m_StartError = ex; m_Ready.Set(); }
            });
            m_UiThread.SetApartmentState(ApartmentState.STA);
            m_UiThread.Start();
            m_Ready.WaitOne(60000);
            if (m_StartError != null) throw m_StartError;
        }

        public T Ui<T>(Func<T> f) { return (T)Form.Invoke(f); }
        public void Ui(Action a) { Form.Invoke(a); }
        /// <summary>Runs a user action without waiting for it: an action may open a dialog.</summary>
        public void Post(Action a) { Form.BeginInvoke(a); }

        public void Dispose()
        {
            Ui(() => { Engine.Stop(); Application.ExitThread(); });
            AppSetting settings = new AppSetting();
            settings.Update("CatalogPath", "", true);
            settings.Save();
            m_UiThread.Join(10000);
            File.Delete(State);
        }
    }

    /// <summary>
    /// The MD20 LON Loader against the LON network stand-in, through the main window's own menu handlers.
    /// </summary>
    public class LonLoaderTests : IClassFixture<LoaderFixture>
    {
        const string MD20 = "04a1b2c3d401", NODE = "05f0e1d2c3b4", SILENT = "0102030405ff";
        readonly LoaderFixture m_App;
        readonly Engine m_Engine;

        public LonLoaderTests(LoaderFixture app)
        {
            m_App = app;
            m_Engine = app.Engine;
        }

        internal static object Field(object o, string name)
        {
            for (Type t = o.GetType(); ; t = t.BaseType)
            {
                FieldInfo f = t.GetField(name, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public);
                if (f != null) return f.GetValue(o);
            }
        }

        /// <summary>Waits until done is true, asked on the thread of the window given (the main window unless told).</summary>
        bool Wait(Func<bool> done, int ms = 10000, Control on = null)
        {
            on = on ?? m_App.Form;
            DateTime end = DateTime.Now.AddMilliseconds(ms);
            while (DateTime.Now < end)
            {
                if ((bool)on.Invoke(done)) return true;
                Thread.Sleep(50);
            }
            return (bool)on.Invoke(done);
        }

        /// <summary>A message posted to the control as X11 delivers it (mouse messages at a point of its client area).</summary>
        static void Post(Control control, int message, int wParam, Point at)
        {
            Type msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
            typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", BindingFlags.NonPublic | BindingFlags.Static, null,
                new[] { typeof(IntPtr), msg, typeof(IntPtr), typeof(IntPtr) }, null).Invoke(null, new object[] { control.Handle, Enum.ToObject(msg, message), (IntPtr)wParam, (IntPtr)((at.Y << 16) | at.X) });
        }

        /// <summary>A click (left unless told) in the middle of this place of the control, by its mouse messages.</summary>
        static void Click(Control control, Rectangle place, bool right = false)
        {
            Point at = new Point(place.X + place.Width / 2, place.Y + place.Height / 2);
            Post(control, right ? 0x204 : 0x201, right ? 2 : 1, at);
            Post(control, right ? 0x205 : 0x202, 0, at);
        }

        /// <summary>Whether the middle of the control, where its page area has it, shows its background on the screen.</summary>
        static bool OnScreen(Control control)
        {
            Control area = control.Parent.Parent;
            using (Bitmap shot = new Bitmap(1, 1))
            using (Graphics g = Graphics.FromImage(shot))
            {
                g.CopyFromScreen(area.PointToScreen(new Point(control.Parent.Left + control.Left + control.Width / 2, control.Parent.Top + control.Top + control.Height / 2)), Point.Empty, shot.Size);
                return shot.GetPixel(0, 0).ToArgb() == control.BackColor.ToArgb();
            }
        }

        BaseItem Item(string name) { return ((DotNetBarManager)Field(m_App.Form, "dnbManager")).GetItem(name); }
        void Click(string name) { m_App.Post(() => Item(name).RaiseClick()); }
        ListView Devices { get { return (ListView)Field(m_App.Form, "devicesLV"); } }
        ListView Details { get { return (ListView)Field(m_App.Form, "detailsViewLV"); } }

        void OpenInterface()
        {
            m_App.Ui(() =>
            {
                if ((bool)Field(m_App.Form, "bInterfaceOpened")) Item("mnuInterfaceClose").RaiseClick();
                ComboBoxItem list = (ComboBoxItem)Item("mnuInterfaceList");
                list.SelectedIndex = list.Items.IndexOf("LON1");
                Item("mnuInterfaceList").RaiseClick();
                Item("mnuInterfaceOpen").RaiseClick();
            });
        }

        void Scan()
        {
            Click("mnuNetworkFindScan");
            Assert.True(Wait(() => Devices.Items.Count == 2), "the scan lists both nodes");
        }

        /// <summary>The lines of the main window's log.</summary>
        string[] Log
        {
            get { return ((JALBERIO.UI.EventsLogControl)Field(m_App.Form, "eventsLogged")).LoggedEvents.Cast<JALBERIO.UI.LoggedEvent>().Select(e => e.description).ToArray(); }
        }

        /// <summary>Network > Add device by Neuron ID..., the Neuron ID typed in the dialog, OK.</summary>
        void AddByNeuronId(string neuronId)
        {
            Click("mnuNetworkFindNeuron");
            Form dialog = null;
            Assert.True(Wait(() => (dialog = Application.OpenForms.OfType<AddByNeuronIDForm>().FirstOrDefault()) != null));
            m_App.Ui(() =>
            {
                dialog.Controls.OfType<TextBox>().Single().Text = neuronId;
                Button ok = dialog.Controls.OfType<Button>().Single(b => b.Text == "OK");
                Assert.True(ok.Enabled);
                ok.PerformClick();
            });
        }

        int DiscoveredInTheNetworkDatabase()
        {
            return BelraVexNetwork.Use(m => m.Projects.Where(p => !p.Removed).Sum(p => p.Discovered.Count), false);
        }

        ListViewItem Row(string neuronId)
        {
            return Devices.Items.Cast<ListViewItem>().FirstOrDefault(i => ((INetworkDevice)i.Tag).PhysicalAddress == neuronId);
        }

        [Fact]
        public void StartListsTheInterfacesAndPlugIns()
        {
            Assert.Contains("LON1", m_App.Ui(() => ((ComboBoxItem)Item("mnuInterfaceList")).Items.Cast<object>().Select(o => o.ToString()).ToArray()));
            Assert.Equal("Generic loom plug-in", m_Engine.AvailablePlugIns.Last().getShortDescription());
        }

        [Fact]
        public void OpenScanDetailsAndClose()
        {
            OpenInterface();
            Scan();
            Assert.True(m_App.Ui(() => Row(MD20) != null && Row(NODE) != null));

            // the details pane of the selected device
            m_App.Post(() => Row(NODE).Selected = true);
            Assert.True(Wait(() => Details.Items.Cast<ListViewItem>().Any(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Any(s => s.Text == NODE))));

            Click("mnuInterfaceClose");
            Assert.True(Wait(() => Devices.Items.Count == 0));
            Assert.False(m_Engine.networkInterface.CloseNetwork());
        }

        [Fact]
        public void ServicePinWritesItsFile()
        {
            string file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CommGalvoZoExpress", "ServicePin_" + MD20 + ".txt");
            File.Delete(file);
            OpenInterface();
            Assert.True(Wait(() => (bool)Field(m_App.Form, "bServicePinEnabled")));

            BelraVexNetwork.PressServicePin(MD20);
            Assert.True(Wait(() => File.Exists(file) && Row(MD20) != null), "the service pin writes its file and lists the node");
            DateTime pressed = DateTime.Parse(File.ReadAllLines(file)[0]);
            Assert.True((DateTime.Now - pressed).TotalSeconds < 30);
        }

        [Fact]
        public void ServicePinWritesItsFileForAUserWithoutTheFolder()
        {
            // a user other than the one who ran the setup: no folder for the service-pin files yet
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CommGalvoZoExpress");
            Directory.Delete(folder, true);
            if (!m_App.Ui(() => (bool)Field(m_App.Form, "bInterfaceOpened")))
                OpenInterface();
            Assert.True(Wait(() => (bool)Field(m_App.Form, "bServicePinEnabled")));

            BelraVexNetwork.PressServicePin(NODE);
            Assert.True(Wait(() => File.Exists(Path.Combine(folder, "ServicePin_" + NODE + ".txt"))), "the service pin writes its file");
        }

        [Fact]
        public void AddByNeuronIdRemoveAndScanAgain()
        {
            OpenInterface();
            AddByNeuronId(NODE);
            Assert.True(Wait(() => Row(NODE) != null));
            // a well-formed Neuron ID with no node behind it: the add fails as the log tells, the program goes on
            AddByNeuronId(SILENT);
            Assert.True(Wait(() => Log.Any(l => l.StartsWith("Failed to add device by NeuronID (" + SILENT + ")"))));
            Scan();

            // the selected devices leave the list and the network database, and a later scan finds them again
            m_App.Ui(() =>
            {
                Row(MD20).Selected = true;
                Row(NODE).Selected = true;
                Assert.True(Item("cmDevRemove").Enabled);
                Item("cmDevRemove").RaiseClick();
            });
            Assert.Equal(0, m_App.Ui(() => Devices.Items.Count));
            Assert.Empty(m_Engine.networkInterface.DevicesDiscovered);
            Scan();

            Click("mnuNetworkRemoveAll");
            Assert.True(Wait(() => Devices.Items.Count == 0));
            Assert.Empty(m_Engine.networkInterface.DevicesDiscovered);
            Scan();
        }

        [Fact]
        public void ScanListsALargeNetworkAndEscAbortsARunningScan()
        {
            const int ADDED = 400;
            BelraVexNetwork.Change(m =>
            {
                for (int i = 0; i < ADDED; i++)
                    m.Wire.Add(new WireDevice { Interface = "LON1", NeuronId = (0x070000000000L + i).ToString("x12"), ProgramId = "80000C0B03040402", Subnet = 2 + i / 100, Node = 1 + i % 100 });
            });
            // a slow network: the scan goes on from its first node once the user has pressed ESC
            ManualResetEvent escPressed = new ManualResetEvent(false);
            __BelraVexObjectsServer_AdvancementExEventHandler slowNetwork = delegate { escPressed.WaitOne(20000); escPressed.Set(); };
            BelraVexObjectsServer server = null;
            try
            {
                OpenInterface();
                server = (BelraVexObjectsServer)typeof(LoomClient).GetProperty("loomServer", BindingFlags.NonPublic | BindingFlags.Instance)
                    .GetValue(Field(m_Engine.networkInterface, "_loomClient"));
                server.AdvancementEx += slowNetwork;
                Click("mnuNetworkFindScan");
                // ESC on the wait dialog once the window lists the first node found
                Form wait = (Form)Field(m_App.Form, "_waitDlg");
                Assert.True(Wait(() => wait.Visible && Log.Any(l => l.EndsWith("added to discovered collection"))));
                m_App.Ui(() => typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(wait, new object[] { new KeyEventArgs(Keys.Escape) }));
                escPressed.Set();
                Assert.True(Wait(() => !wait.Visible, 60000));
                Assert.Contains("Scan network interrupted by the user", m_App.Ui(() => Log));
                Assert.InRange(DiscoveredInTheNetworkDatabase(), 1, ADDED);

                Click("mnuNetworkFindScan");
                Assert.True(Wait(() => Devices.Items.Count == ADDED + 2, 120000), "the scan lists the whole network");
            }
            finally
            {
                if (server != null)
                    server.AdvancementEx -= slowNetwork;
                BelraVexNetwork.Change(m => m.Wire.RemoveAll(w => w.NeuronId.StartsWith("07")));
            }
        }

        [Fact]
        public void LaunchGenericPlugInAndWriteAnNV()
        {
            OpenInterface();
            Scan();
            m_App.Post(() => { Row(NODE).Selected = true; Item("cmDevPlugIn").RaiseClick(); });
            ManagedDevice managed = null;
            Assert.True(Wait(() => (managed = ((System.Collections.ArrayList)Field(m_Engine, "_managedDevices")).Cast<ManagedDevice>()
                .FirstOrDefault(d => d.device.PhysicalAddress == NODE && d.plugIn != null)) != null, 30000), "the generic plug-in opens for the node");
            Assert.Equal("Generic loom plug-in", managed.plugInInfo.getShortDescription());

            // an NV written through the plug-in's device engine is read back from the node
            ILonProfile profile = ((ISynchLonNetworkDeviceEngine)((JALBERIO.PlugIns.LON.FXPlugIn.CommGalvoZoPlugIn)managed.plugIn).networkEngine).getProfile(true);
            ILonNV setpoint = profile.NVs.Cast<ILonNV>().First(nv => nv.Name == "nviSetpoint");
            Assert.IsAssignableFrom<ILonNVI>(setpoint);
            setpoint.Value = setpoint.VarType.createInstance("22.5");
            Assert.Equal(22.5, setpoint.Value.ToNumeric(), 2);
            Assert.Equal(new byte[] { 0x08, 0xCA }, BelraVexNetwork.Use(m => m.Find(NODE).Nvs.First(n => n.Name == "nviSetpoint").Value, false));
            Assert.Equal(1, setpoint.CPs.Count);
            // nviSwitch written whole (SW_ON), then its value field in the plug-in window: the Profile tab, nviSwitch and
            // nviSetpoint opened and closed by mouse, a right click on nviSwitch's value, Edit... in the menu shown, 50 typed, OK
            ILonNV nviSwitch = profile.NVs.Cast<ILonNV>().First(nv => nv.Name == "nviSwitch");
            nviSwitch.Value = nviSwitch.VarType.createInstance(new byte[] { 0, 1 });
            Form plugInWindow = managed.plugIn.getMainForm();
            Control viewer = (Control)Field(plugInWindow, "netProfileBrowserCtrl");
            TreeView nvis = (TreeView)Field(viewer, "nviTreeView");
            TabStrip tabs = ((Control)Field(plugInWindow, "tabControl")).Controls.OfType<TabStrip>().Single();
            Rectangle profileTab = Rectangle.Empty;
            Assert.True(Wait(() => (profileTab = ((List<KeyValuePair<TabItem, Rectangle>>)Field(tabs, "m_TabBounds")).FirstOrDefault(t => t.Key.Text == "Profile").Value) != Rectangle.Empty, on: plugInWindow), "the tabs are drawn");
            Click(tabs, profileTab);
            TreeNode node = null;
            Assert.True(Wait(() => nvis.Visible && (node = nvis.Nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text == "nviSwitch")) != null, on: plugInWindow), "the Profile tab shows nviSwitch");
            // the + / - boxes left of the nodes' images clicked in turn, the loader's window thread running (Mono's tree scrolled
            // the rows below a node opened or closed and waited for the X server's answer, which that thread took now and then)
            for (int i = 0; i < 21; i++)
            {
                TreeNode toggled = i % 2 == 0 ? node : nvis.Nodes[0];
                bool open = toggled.IsExpanded;
                Rectangle text = toggled.Bounds;
                Click(nvis, new Rectangle(text.X - nvis.Indent - nvis.ImageList.ImageSize.Width, text.Y, 10, text.Height));
                Assert.True(Wait(() => toggled.IsExpanded != open, on: plugInWindow), "a click on its box opens or closes " + toggled.Text);
                plugInWindow.Invoke(new Action(() => { })); // the tree laid out again once the click is handled
            }
            Click(nvis, node.Nodes[0].Bounds, true);
            Control shown = null;
            Assert.True(Wait(() => (shown = (Control)Field(nvis.ContextMenu, "Wnd")) != null && shown.Visible, on: plugInWindow), "the menu is shown");
            MenuItem edit = nvis.ContextMenu.MenuItems.Cast<MenuItem>().Single(i => i.Text == "Edit...");
            // Mono's menu takes the pointer's place for its clicks, which go to the window that grabs the pointer
            Rectangle item = (Rectangle)Field(edit, "bounds");
            plugInWindow.Invoke(new Action(() => Cursor.Position = shown.PointToScreen(new Point(item.X + item.Width / 2, item.Y + item.Height / 2))));
            Click(plugInWindow, Rectangle.Empty);
            EditNumericItemForm dialog = null;
            Assert.True(Wait(() => (dialog = Application.OpenForms.OfType<EditNumericItemForm>().FirstOrDefault()) != null && dialog.Visible, on: plugInWindow), "the edit dialog opens");
            TextBox typed = (TextBox)Field(dialog, "newValueTB");
            Post(typed, 0x100, (int)Keys.D5, Point.Empty);
            Post(typed, 0x100, (int)Keys.D0, Point.Empty);
            Assert.True(Wait(() => typed.Text == "50", on: plugInWindow));
            Button ok = (Button)Field(dialog, "setValueBt");
            Click(ok, ok.ClientRectangle);
            Assert.True(Wait(() => !dialog.Visible, on: plugInWindow));
            // the node holds 50 % and still SW_ON; the window reads both fields back when they are clicked
            Assert.Equal(new byte[] { 100, 1 }, BelraVexNetwork.Use(m => m.Find(NODE).Nvs.First(n => n.Name == "nviSwitch").Value, false));
            ListView values = (ListView)Field(viewer, "nviListView");
            Func<string> shownValue = () => values.Items.Cast<ListViewItem>().Where(i => i.Text == "Value").Select(i => i.SubItems[1].Text).FirstOrDefault();
            Click(nvis, node.Nodes[1].Bounds);
            Assert.True(Wait(() => shownValue() == "SW_ON", on: plugInWindow));
            Click(nvis, node.Nodes[0].Bounds);
            Assert.True(Wait(() => shownValue() == "50", on: plugInWindow));
            // the profile pane's Outputs page clicked (the pointer moved there first, as X11 tells it) shows its tree
            // on screen, where nvoSpaceTemp, clicked, reads 23.45 from the node; the Configuration properties page shows its tree
            BelraVexNetwork.Change(m => m.Find(NODE).Nvs.First(n => n.Name == "nvoSpaceTemp").Value = new byte[] { 0x09, 0x29 });
            ToolStrip pages = (ToolStrip)Field(((DotNetBarManager)Field(viewer, "dotNetBarManager")).Bars[0], "m_Tabs");
            Func<string, string, TreeView> showPage = (text, treeName) =>
            {
                TreeView tree = (TreeView)Field(viewer, treeName);
                m_App.Ui(() =>
                {
                    Rectangle tab = (Rectangle)plugInWindow.Invoke(new Func<Rectangle>(() => pages.Items.Cast<ToolStripItem>().Single(i => i.Text == text).Bounds));
                    Post(pages, 0x200, 0, new Point(tab.X + tab.Width / 2, tab.Y + tab.Height / 2));
                    Click(pages, tab);
                    Assert.True(Wait(() => tree.Visible && tree.Nodes.Count > 0 && OnScreen(tree), on: plugInWindow), "the " + text + " page shows its tree");
                });
                return tree;
            };
            TreeView nvos = showPage("Outputs", "nvoTreeView");
            node = nvos.Nodes.Cast<TreeNode>().Single(n => n.Text == "nvoSpaceTemp");
            Click(nvos, node.Bounds);
            values = (ListView)Field(viewer, "nvoListView");
            Assert.True(Wait(() => shownValue() == "23.45", on: plugInWindow));
            Assert.Equal("nciMaxSendT", showPage("Configuration properties", "cpTreeView").Nodes[0].Text);
            // the plug-in window's Wink command reaches the node
            int winks = BelraVexNetwork.Use(m => m.Find(NODE).Winks, false);
            DotNetBarManager bars = (DotNetBarManager)Field(plugInWindow, "dotNetBarManager");
            plugInWindow.BeginInvoke(new Action(() => bars.GetItem("mnuWinkDevice", true).RaiseClick()));
            Assert.True(Wait(() => BelraVexNetwork.Use(m => m.Find(NODE).Winks, false) > winks));
            // node mode: Hard offline takes the node to the configured-offline state, it does not wink it
            plugInWindow.BeginInvoke(new Action(() => bars.GetItem("mnuChangeStatusHardOffline", true).RaiseClick()));
            Assert.True(Wait(() => BelraVexNetwork.Use(m => m.Find(NODE).State, false) == LonNodeStatus.NODE_STATE_CFG_OFFLINE));
            Assert.Equal(winks + 1, BelraVexNetwork.Use(m => m.Find(NODE).Winks, false));
            BelraVexNetwork.Change(m => m.Find(NODE).State = LonNodeStatus.NODE_STATE_CFG_ONLINE);

            // the user closes the plug-in window
            plugInWindow.Invoke(new Action(plugInWindow.Close));
            Assert.True(Wait(() => m_Engine.PlugInsOpenCount == 0));
        }

        [Fact]
        public void MdPlugInDownloadsAnApdAndTheFilesReadBack()
        {
            string folder = Path.Combine(Path.GetTempPath(), "LonApd_" + Guid.NewGuid().ToString("N"));
            string apd = Path.Combine(folder, "AHUSampleV3.apd");
            Directory.CreateDirectory(folder);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUSampleV3.apd"), apd);
            // the plug-in runs in its own domain: its message boxes are answered and its window closed there
            AppDomain domain = ((Array)Field(m_Engine.plugInsManager, "plugInsFound")).Cast<object>()
                .Where(e => e != null && ((string)Field(e, "plugInFolder")).EndsWith("FX")).Select(e => (AppDomain)Field(e, "appDomain")).Single();
            domain.DoCallBack(BoxAnswerer.Start);
            OpenInterface();
            Scan();
            m_App.Post(() => { Row(MD20).Selected = true; Item("cmDevPlugIn").RaiseClick(); });
            ManagedDevice managed = null;
            Assert.True(Wait(() => (managed = ((System.Collections.ArrayList)Field(m_Engine, "_managedDevices")).Cast<ManagedDevice>()
                .FirstOrDefault(d => d.device.PhysicalAddress == MD20 && d.plugIn != null)) != null, 30000), "the MD plug-in opens for the MD20");
            try
            {
                Assert.Equal("MD-20 LON plug-in", managed.plugInInfo.getShortDescription());
                Func<string> boxes = () => (string)domain.GetData(BoxAnswerer.KEY) ?? "";

                // the plug-in window's download, once its file dialog has given the APD
                CommGalvoZoPlugIn plugIn = (CommGalvoZoPlugIn)Field(managed.plugIn, "_theRemotePlugIn");
                Assert.Equal(DownloadResult.STARTED, plugIn.downloadApplication(apd, 1, false));
                Assert.True(Wait(() => !plugIn.operationRunning, 180000), "the download ends");
                Assert.Equal("Information;", boxes());
                Assert.True(File.Exists(apd + ".jlf"));

                Dictionary<int, byte[]> files = new Dictionary<int, byte[]>();
                LoomNetworkDevice md20 = new LoomNetworkDevice(MD20);
                try
                {
                    Assert.Equal(8, md20.filesCount);
                    for (int i = 0; i < 8; i++)
                    {
                        byte[] data;
                        Assert.Equal(JALBERIO.Common.LongOperationResult.SUCCESS, md20.blockingRandomFTPRead(md20.getFileID(i), 0, md20.getFileSize(i), out data));
                        files[md20.getFileID(i)] = data;
                    }
                }
                finally { md20.Dispose(); }
                // the application is the APD's Export, the value file its CP values table (nciSetpoint 21.00, nciHvacMode 1)
                Assert.Equal(JALBERIO.Utilities.Converters.BaseConverter.HexToByte("00850020040100000000000100000000000000000000000000000000000000220000083401"), files[0xEFFE]);
                Assert.Equal(new byte[] { 0x08, 0x34, 0x01 }, files[1]);
                Assert.Equal("1.0;0,,0\x80,105,2,1;0,,0\x80,108,1,1\0", new string(files[2].Select(b => (char)b).ToArray()));
                Assert.Equal(new byte[2048], files[0xEFFB]);
                // SNVT table: count, then per NV its Neuron index, application index, scaling (A, B) and offset (C)
                Assert.Equal(new byte[] { 0, 3, 0, 0, 0, 1, 0xFE, 0, 0, 1, 0, 1, 1, 0xFE, 0, 0, 2, 0, 2, 5, 0xFD, 0, 0 }, files[0xEFFC]);
                // the sizes file names every written file with the size read back
                byte[] sizes = files[0xEFFF];
                Func<int, int> size = at => (sizes[at] << 16) + (sizes[at + 1] << 8) + sizes[at + 2];
                Assert.Equal(new[] { files[1].Length, files[2].Length, files[0xEFFC].Length, files[0xEFFE].Length },
                    new[] { size(4), size(10), size(22), size(28) });

                // Device > Refresh profile in the plug-in window reloads the profile and logs no failure
                domain.DoCallBack(BoxAnswerer.RefreshProfile);
                Func<string> log = () => { domain.DoCallBack(BoxAnswerer.ReadLog); return (string)domain.GetData(BoxAnswerer.LOG); };
                Assert.True(Wait(() => log().Contains("Reload profile completed"), 60000));
                Assert.DoesNotContain("Reload profile failed!", log());
            }
            finally
            {
                // the user closes the plug-in window
                domain.DoCallBack(BoxAnswerer.CloseWindows);
                Wait(() => m_Engine.PlugInsOpenCount == 0);
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ConfigurationDialogSavesTheLocalAddress()
        {
            Click("mnuFileCfg");
            Form dialog = null;
            Assert.True(Wait(() => (dialog = Application.OpenForms.OfType<ConfigForm>().FirstOrDefault()) != null));
            try
            {
                m_App.Ui(() =>
                {
                    dialog.Controls.OfType<CheckBox>().First(c => c.Text == "Use this local address").Checked = true;
                    NumericUpDown[] address = dialog.Controls.OfType<NumericUpDown>().OrderBy(n => n.Top).ToArray();
                    address[0].Value = 3;
                    address[1].Value = 7;
                    dialog.Controls.OfType<Button>().First(b => b.Text == "OK").PerformClick();
                });
                Assert.True(Wait(() => m_Engine.HostAddress == "3.7"), "the saved settings are reloaded");
                Assert.Equal("1", new AppSetting().Retrieve("LocalAddressMode").ToString());
            }
            finally
            {
                AppSetting settings = new AppSetting();
                settings.Update("LocalAddressMode", 0, true);
                settings.Save();
                m_App.Ui(() => m_Engine.loadConfiguration());
            }
        }

        [Fact]
        public void PlugInsListShowsTheGenericPlugIn()
        {
            Click("mnuAvailablePlugIns");
            Form dialog = null;
            Assert.True(Wait(() => (dialog = Application.OpenForms.OfType<AvailablePlugInsForm>().FirstOrDefault()) != null));
            string[] listed = m_App.Ui(() => dialog.Controls.OfType<ListView>().Single().Items.Cast<ListViewItem>().Select(i => i.Text).ToArray());
            m_App.Ui(() => dialog.Close());
            Assert.Contains("Generic loom plug-in", listed);
        }
    }

    /// <summary>
    /// Run in a plug-in's domain: answers its message boxes (OK, else Cancel) and keeps their captions there.
    /// </summary>
    public static class BoxAnswerer
    {
        public const string KEY = "LON.Tests.Boxes", LOG = "LON.Tests.Log";

        public static void Start()
        {
            Thread answerer = new Thread(() =>
            {
                while (true)
                {
                    Thread.Sleep(100);
                    try
                    {
                        Form box = Application.OpenForms.Cast<Form>().ToArray().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm" && f.Visible);
                        if (box != null)
                            box.Invoke(new Action(() =>
                            {
                                AppDomain.CurrentDomain.SetData(KEY, AppDomain.CurrentDomain.GetData(KEY) + box.Text + ";");
                                box.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == "OK" || b.Text.Replace("&", "") == "Cancel").PerformClick();
                            }));
                    }
                    catch (InvalidOperationException) { } // the forms changed meanwhile: look again
                }
            });
            answerer.IsBackground = true;
            answerer.Start();
        }

        /// <summary>Device > Refresh profile in the plug-in window.</summary>
        public static void RefreshProfile()
        {
            Form window = Application.OpenForms.OfType<CommGalvoZoPlugInMainForm>().Single();
            DotNetBarManager bars = (DotNetBarManager)LonLoaderTests.Field(window, "dotNetBarManager");
            window.BeginInvoke(new Action(() => bars.GetItem("mnuRefreshProfile", true).RaiseClick()));
        }

        /// <summary>Keeps the lines of the plug-in window's log in the domain's data.</summary>
        public static void ReadLog()
        {
            Form window = Application.OpenForms.OfType<CommGalvoZoPlugInMainForm>().Single();
            window.Invoke(new Action(() => AppDomain.CurrentDomain.SetData(LOG, string.Join("\n",
                ((JALBERIO.UI.EventsLogControl)LonLoaderTests.Field(window, "plugInLog")).LoggedEvents.Cast<JALBERIO.UI.LoggedEvent>().Select(e => e.description)))));
        }

        public static void CloseWindows()
        {
            foreach (Form window in Application.OpenForms.OfType<CommGalvoZoPlugInMainForm>().ToArray())
                window.Invoke(new Action(window.Close));
        }
    }
}
