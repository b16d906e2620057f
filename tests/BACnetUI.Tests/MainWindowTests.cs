using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Drawing;
using System.Xml;
using JALBERIO.FX.Applications.Data;
using JALBERIOBacDocLib;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Graphics;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView;
using Xunit;

namespace BACnetUI.Tests
{
    /// <summary>
    /// Runs the program's main window and answers its dialogs as the user would.
    /// </summary>
    public partial class MainWindowProbe
    {
        private MainForm _form;
        private readonly List<string> _seen = new List<string>();

        public string[] Start()
        {
            // The program's domain base ends with a separator, and the driver appends "bacdoc.ini" to
            // it: the runner's test domain, whose base has none, gets one as the program has it.
            AppDomainSetup setup = (AppDomainSetup)typeof(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(AppDomain.CurrentDomain);
            setup.ApplicationBase = setup.ApplicationBase.TrimEnd('/', '\\') + Path.DirectorySeparatorChar;
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            // The program runs once per process: the engine's JoB wrapper keeps the first driver it was
            // given, which an earlier window of this test process closed at its exit. Start as a new process.
            typeof(IEngineManager).Assembly.GetType("JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol.PrivateTransfertWrapper")
                .GetField("_instance", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
            _form = new MainForm();
            _form.Show();
            _pump(20);
            List<string> items = new List<string>();
            items.Add("visible=" + _form.Visible);
            _collectItems(_form, items);
            return items.ToArray();
        }

        /// <summary>
        /// Connection > Open: the router is set to this computer's address, Connect, and the scan
        /// that follows runs over the default address range. Gives the controllers of the network view.
        /// </summary>
        public string[] OpenConnectionAndScan()
        {
            bool configured = false, connected = false, scanned = false;
            string nicAddress = null;
            _answer(delegate(Form dialog)
            {
                string type = dialog.GetType().Name;
                if (type == "ConnectionForm" && !configured)
                {
                    nicAddress = _find(dialog, "_txtIpAddress").Text;
                    configured = true;
                    _click(dialog, "_btnConfigure");
                }
                else if (type == "ConnectionSettingForm")
                {
                    _find(dialog, "_txtRouterIP").Text = nicAddress;
                    _click(dialog, "_btnOK");
                }
                else if (type == "ConnectionForm" && !connected)
                {
                    connected = true;
                    _click(dialog, "bScan");
                }
                else if (type == "ScanForm" && !scanned)
                {
                    scanned = true;
                    _click(dialog, "bScan");
                }
                else if (type != "ConnectionForm" && type != "ScanForm" && type != "frmScanning")
                {
                    // Any other dialog (a message) is noted with its text and closed.
                    _seen.Add(type + ":" + dialog.Text);
                    dialog.DialogResult = DialogResult.OK;
                }
            }, "_mnuBarKEY_OPEN_CONNECTION");

            List<string> controllers = new List<string>();
            foreach (ListView view in _all<ListView>(_form))
                foreach (ListViewItem item in view.Items)
                    if (item.GetType().Name == "ControllerListViewItem")
                        controllers.Add(item.Text);
            controllers.AddRange(_seen.Select(s => "dialog:" + s));
            return controllers.ToArray();
        }

        /// <summary>
        /// Right click on the controller in the network view: selects it and opens its menu as the view's
        /// own handler does, then clicks the menu item of that text.
        /// </summary>
        public void ClickControllerMenu(int deviceId, string itemText, Action<Form> onDialog = null)
        {
            ControllerListViewItem item = _selectController(deviceId);
            // The selection reads the controller's device object (its system status enables the menu items).
            _pump(100);
            // The menu _handleContextMenu builds for the selection (it shows it at the cursor and keeps no reference).
            object network = _field(_form, "_uiNetworkManager");
            Type menuType = network.GetType().Assembly.GetType("JALBERIO.FXCommProBacNet.UI.Application.Network.ControllerContextMenu");
            object menu = Activator.CreateInstance(menuType, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null,
                new object[] { network, _field(network, "_engineManager"), true, new List<IController> { item.Controller }, null }, null);
            List<ToolStripItem> items = new List<ToolStripItem>();
            _flatten(((ContextMenuStrip)_field(menu, "_cxMenu")).Items, items);
            // "Group/Item" names an item of a group's submenu.
            string[] path = itemText.Split('/');
            ToolStripItem click = path.Length == 2
                ? ((ToolStripDropDownItem)items.First(i => i.Text == path[0])).DropDownItems.Cast<ToolStripItem>().First(i => i.Text == path[1])
                : items.First(i => i.Text == itemText);
            _answer(onDialog ?? delegate(Form dialog)
            {
                // The wait form closes itself when the service ends; a message is noted and closed.
                if (dialog.GetType().Name == "frmScanning")
                    return;
                _seen.Add(dialog.GetType().Name + ":" + dialog.Text);
                dialog.DialogResult = DialogResult.OK;
            }, null, click);
        }

        /// <summary>A click on the controller in the network view selects it.</summary>
        private ControllerListViewItem _selectController(int deviceId)
        {
            ControllerListViewItem item = _controllerItem(deviceId);
            item.ListView.SelectedItems.Clear();
            item.Selected = true;
            typeof(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(item.ListView,
                new object[] { new MouseEventArgs(MouseButtons.Left, 1, item.Bounds.X + 2, item.Bounds.Y + 2, 0) });
            return item;
        }

        /// <summary>
        /// Network > Scan, and Abort in the wait window as soon as it shows. False when the window is
        /// still open 30 s after Abort (it is then closed).
        /// </summary>
        public bool ScanAndAbort()
        {
            bool closed = true;
            System.Diagnostics.Stopwatch aborted = null;
            _answer(delegate(Form dialog)
            {
                if (dialog.GetType().Name == "ScanForm" && dialog.DialogResult == DialogResult.None)
                    _click(dialog, "bScan");
                else if (dialog.GetType().Name == "frmScanning" && aborted == null)
                {
                    aborted = System.Diagnostics.Stopwatch.StartNew();
                    _click(dialog, "_btnAbort");
                }
                else if (aborted != null && aborted.Elapsed.TotalSeconds > 30)
                {
                    closed = false;
                    dialog.Dispose();
                }
            }, "_mnuBarKEY_SCAN");
            return closed;
        }

        /// <summary>Controller menu > Explore profile; gives the object names of the profile tree.</summary>
        public string[] ExploreProfile(int deviceId)
        {
            ClickControllerMenu(deviceId, "Explore profile");
            return _objectNodes().Select(n => n.Object.Name()).ToArray();
        }

        /// <summary>The texts of the profile tree's object type nodes.</summary>
        public string[] TypeNodes()
        {
            return _all<TreeView>(_form).SelectMany(t => t.Nodes.Cast<TreeNode>()).SelectMany(n => n.Nodes.OfType<BACnetTypeTreeNodeItem>()).Select(n => n.Text).ToArray();
        }

        /// <summary>Right click on the object in the profile tree, "Add single watch" of the menu the tree builds for it.</summary>
        public void WatchObject(string objectName, string itemText = "Add single watch")
        {
            ObjectTreeNodeItem node = _objectNodes().First(n => n.Object.Name() == objectName);
            node.TreeView.SelectedNode = node;
            Type menuType = node.TreeView.GetType().Assembly.GetType("JALBERIO.FXCommProBacNet.UI.Application.Profile.ProfileContextMenu");
            object menu = Activator.CreateInstance(menuType, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null,
                new object[] { _field(node.TreeView, "_uiProfileManager"), _field(node.TreeView, "_watchManager"), node.Object, null }, null);
            List<ToolStripItem> items = new List<ToolStripItem>();
            _flatten(((ContextMenuStrip)_field(menu, "_cxMenu")).Items, items);
            items.First(i => i.Text == itemText).PerformClick();
            _pump(25);
        }

        /// <summary>
        /// Selects the object in the profile tree, clicks into the property's value cell of the object
        /// details grid, types the value and ends the edit. False when the cell refuses the value: the
        /// edit is then dropped (Escape).
        /// </summary>
        public bool WriteProperty(string objectName, int propertyId, string value)
        {
            ObjectTreeNodeItem node = _objectNodes().First(n => n.Object.Name() == objectName);
            node.TreeView.SelectedNode = node;
            _pump(25);
            DataGridView grid = _all<DataGridView>(_form).First(g => g.Rows.OfType<BACnetGridRow>().Any());
            grid.CurrentCell = grid.Rows.OfType<BACnetGridRow>().First(r => r.UIBaseRowData.BACnetProperty.BACnetPropertyIdentifier == propertyId).Cells[1];
            grid.BeginEdit(true);
            grid.EditingControl.Text = value;
            bool ended = grid.EndEdit();
            if (!ended)
                grid.CancelEdit();
            _pump(25);
            return ended;
        }

        /// <summary>
        /// Right click on the property's value cell in the object details grid: the menu the grid's
        /// handler builds for it (it shows it at the cursor and keeps no reference), then its item of that text.
        /// </summary>
        public void ClickPropertyMenu(int propertyId, string itemText)
        {
            object view = _field(_field(_form, "_uiObjDetailsManager"), "_objectDataGridView");
            object menu = Activator.CreateInstance(view.GetType().Assembly.GetType("JALBERIO.FXCommProBacNet.UI.Application.ContextMenu.PropertyContextMenu"),
                BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null,
                new object[] { _field(view, "_ObjectManager"), _field(view, "_selectedBacNetObejct"), propertyId, _field(view, "_loggerCallBack") }, null);
            ((ContextMenuStrip)_field(menu, "_cxMenu")).Items.Cast<ToolStripItem>().First(i => i.Text == itemText).PerformClick();
            _pump(25);
        }

        /// <summary>The cells of the object's row in the watch grid, once they show the value (or after 15 s).</summary>
        public string[] WatchedRow(string objectName, string value)
        {
            string[] cells = new string[0];
            for (int i = 0; i < 750 && !cells.Contains(value); i++)
            {
                _pump(1);
                cells = _all<DataGridView>(_form).SelectMany(g => g.Rows.Cast<DataGridViewRow>())
                    .Where(r => r.GetType().Name.StartsWith("WatchedObjectData") && ((ICommProObject)r.GetType().GetProperty("Object").GetValue(r)).Name() == objectName)
                    .SelectMany(r => r.Cells.Cast<DataGridViewCell>()).Select(c => Convert.ToString(c.Value)).ToArray();
            }
            return cells;
        }

        private List<ObjectTreeNodeItem> _objectNodes()
        {
            List<ObjectTreeNodeItem> nodes = new List<ObjectTreeNodeItem>();
            foreach (TreeView tree in _all<TreeView>(_form))
                _nodes(tree.Nodes, nodes);
            return nodes;
        }

        private static void _nodes(TreeNodeCollection collection, List<ObjectTreeNodeItem> found)
        {
            foreach (TreeNode node in collection)
            {
                if (node is ObjectTreeNodeItem)
                    found.Add((ObjectTreeNodeItem)node);
                _nodes(node.Nodes, found);
            }
        }

        /// <summary>
        /// Controller menu Application > Download: in the download form the controller's row is
        /// clicked, then its file cell's button (the file dialog gets the path, the question on the
        /// missing BACnet profile is answered Yes), Start, and OK once the controller is done. Gives
        /// the row's notes (the compatibility found) and its progress text.
        /// </summary>
        public string[] DownloadApplication(int deviceId, string path)
        {
            string[] row = null;
            ClickControllerMenu(deviceId, "Application/Download", delegate(Form dialog)
            {
                if (AnswerFileDialog(_fileDialogs, dialog, path))
                    return;
                if (dialog.GetType().Name != "FrmDownloadApps")
                {
                    dialog.DialogResult = DialogResult.Yes;
                    return;
                }
                DataGridView grid = (DataGridView)_find(dialog, "dgDeviceList");
                Button ok = (Button)_find(dialog, "btOk");
                if (grid.Rows[0].Cells[3].Tag == null)
                {
                    Rectangle cell = grid.GetCellDisplayRectangle(3, 0, false);
                    dialog.BeginInvoke(new MethodInvoker(delegate
                    {
                        _clickAt(grid, grid.GetCellDisplayRectangle(1, 0, false).Location + new Size(5, 5));
                        _clickAt(grid, new Point(cell.Right - 5, cell.Top + 5));
                    }));
                }
                else if (row == null)
                {
                    // Start, or Close when the file is not compatible.
                    row = new[] { Convert.ToString(grid.Rows[0].Cells[5].Value), null };
                    _click(dialog, ok.Enabled ? "btOk" : "btStop");
                }
                else if (ok.Enabled && Convert.ToString(ok.Tag) == "KEY_PROGRESS_BT_OK")
                {
                    row[1] = Convert.ToString(grid.Rows[0].Cells[4].Value);
                    _click(dialog, "btOk");
                }
            });
            return row;
        }

        /// <summary>A click on the control at the point (left unless told): button down, up, then the click.</summary>
        private static void _clickAt(Control control, Point point, MouseButtons button = MouseButtons.Left)
        {
            MouseEventArgs e = new MouseEventArgs(button, 1, point.X, point.Y, 0);
            foreach (string handler in new[] { "OnMouseDown", "OnMouseUp", "OnMouseClick" })
                typeof(Control).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { e });
        }

        /// <summary>
        /// Controller menu Application > Upload: the file dialog gets the path, the progress form is
        /// closed with OK once it shows the result, which is given; after 60 s Abort is clicked (the
        /// question answered Yes), and a form still open 30 s later is given up ("hung").
        /// </summary>
        public string UploadApplication(int deviceId, string path)
        {
            string status = null;
            System.Diagnostics.Stopwatch running = null;
            ClickControllerMenu(deviceId, "Application/Upload", delegate(Form dialog)
            {
                Control shown = _find(dialog, "_lblStatus");
                if (AnswerFileDialog(_fileDialogs, dialog, path))
                    return;
                if (shown == null)
                {
                    dialog.DialogResult = DialogResult.Yes;
                    return;
                }
                running = running ?? System.Diagnostics.Stopwatch.StartNew();
                if (shown.Text.Length > 0)
                {
                    status = shown.Text;
                    _click(dialog, "_btnAbort");
                }
                else if (running.Elapsed.TotalSeconds > 90)
                {
                    status = "hung";
                    dialog.Dispose();
                }
                else if (running.Elapsed.TotalSeconds > 60 && _find(dialog, "_btnAbort").Enabled)
                    _click(dialog, "_btnAbort");
            });
            return status;
        }

        /// <summary>The device ids of the network view, then those of the engine's list.</summary>
        public string ControllerIds()
        {
            IEngineManager engine = (IEngineManager)_field(_field(_form, "_uiNetworkManager"), "_engineManager");
            return string.Join(",", _all<ListView>(_form).SelectMany(v => v.Items.OfType<ControllerListViewItem>()).Select(i => i.Controller.DeviceId).OrderBy(i => i))
                + "/" + string.Join(",", engine.NetworkManager.ControllerList().Select(c => c.DeviceId).OrderBy(i => i));
        }

        private ControllerListViewItem _controllerItem(int deviceId)
        {
            return _all<ListView>(_form).SelectMany(v => v.Items.OfType<ControllerListViewItem>()).First(i => i.Controller.DeviceId == deviceId);
        }

        /// <summary>Network > Remove all; gives the controllers left in the network view and in the engine.</summary>
        public int[] RemoveAll()
        {
            _answer(delegate(Form dialog) { dialog.DialogResult = DialogResult.Yes; }, "_mnuBarKEY_REMOVE_ALL");
            object network = _field(_form, "_uiNetworkManager");
            IEngineManager engine = (IEngineManager)_field(network, "_engineManager");
            return new[] { _all<ListView>(_form).Sum(v => v.Items.OfType<ControllerListViewItem>().Count()), engine.NetworkManager.ControllerList().Count() };
        }

        private static object _field(object owner, string name)
        {
            for (Type t = owner.GetType(); t != null; t = t.BaseType)
            {
                FieldInfo f = t.GetField(name, BindingFlags.NonPublic | BindingFlags.Instance);
                if (f != null)
                    return f.GetValue(owner);
            }
            throw new MissingFieldException(owner.GetType().Name, name);
        }

        /// <summary>File > Exit, answering Yes.</summary>
        public bool Exit()
        {
            _answer(delegate(Form dialog) { dialog.DialogResult = DialogResult.Yes; }, null);
            return _form.IsDisposed;
        }

        private void _answer(Action<Form> onDialog, string menuItem, ToolStripItem item = null, Action show = null)
        {
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
            timer.Interval = 200;
            timer.Tick += delegate
            {
                // Only the dialog on top takes input.
                Form open = System.Windows.Forms.Application.OpenForms.Cast<Form>().LastOrDefault(f => f != _form && f.Modal && f.Visible);
                if (open != null)
                {
                    if (!_seen.Contains(open.GetType().Name))
                        _seen.Add(open.GetType().Name);
                    onDialog(open);
                }
            };
            timer.Start();
            if (show != null)
                show();
            else if (item != null)
                item.PerformClick();
            else if (menuItem != null)
                _findItem(_form, menuItem).PerformClick();
            else
                _form.Close();
            _pump(10);
            timer.Stop();
        }

        private static void _click(Form dialog, string button)
        {
            Button b = (Button)_find(dialog, button);
            dialog.BeginInvoke(new MethodInvoker(b.PerformClick));
        }

        private static void _pump(int times)
        {
            for (int i = 0; i < times; i++)
            {
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(20);
            }
        }

        private static Control _find(Control control, string name)
        {
            return _all<Control>(control).FirstOrDefault(c => c.Name == name);
        }

        private static IEnumerable<T> _all<T>(Control control) where T : Control
        {
            if (control is T)
                yield return (T)control;
            foreach (Control child in control.Controls)
                foreach (T found in _all<T>(child))
                    yield return found;
        }

        private static ToolStripItem _findItem(Control control, string name)
        {
            List<ToolStripItem> items = new List<ToolStripItem>();
            foreach (ToolStrip strip in _all<ToolStrip>(control))
                _flatten(strip.Items, items);
            return items.First(i => i.Name == name);
        }

        private static void _collectItems(Control control, List<string> names)
        {
            List<ToolStripItem> items = new List<ToolStripItem>();
            foreach (ToolStrip strip in _all<ToolStrip>(control))
                _flatten(strip.Items, items);
            foreach (ToolStripItem item in items)
                if (!string.IsNullOrEmpty(item.Name))
                    names.Add(item.Name + "=" + item.Enabled);
        }

        private static void _flatten(ToolStripItemCollection collection, List<ToolStripItem> items)
        {
            foreach (ToolStripItem item in collection)
            {
                items.Add(item);
                ToolStripDropDownItem dropDown = item as ToolStripDropDownItem;
                if (dropDown != null)
                    _flatten(dropDown.DropDownItems, items);
            }
        }
    }

    public class MainWindowTests
    {
        private static void _run(Action<MainWindowProbe> job)
        {
            // The program finds its driver from the current directory: it runs from its folder.
            string previous = Directory.GetCurrentDirectory();
            try
            {
                job(new MainWindowProbe());
            }
            finally
            {
                Directory.SetCurrentDirectory(previous);
            }
        }

        [Fact]
        public void StartShowsTheMainWindowWithOnlyOpenConnectionOfTheNetworkCommands()
        {
            _run(probe =>
            {
                List<string> items = new List<string>(probe.Start());

                Assert.Contains("visible=True", items);
                Assert.Contains("_mnuBarKEY_OPEN_CONNECTION=True", items);
                Assert.Contains("_mnuBarKEY_CLOSE_CONNECTION=False", items);
                Assert.Contains("_mnuBarKEY_SCAN=False", items);
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void OpenConnectionScansAndShowsTheControllersOfTheNetworkAndRemoveAllEmptiesIt()
        {
            _run(probe =>
            {
                probe.Start();
                List<string> found = new List<string>(probe.OpenConnectionAndScan());

                Assert.Contains("dialog:ScanForm", found);
                Assert.Equal(4, found.Count(f => !f.StartsWith("dialog:")));
                // Network > Scan, aborted at once: the wait window closes.
                Assert.True(probe.ScanAndAbort());
                // Network > Remove all empties the view and the engine's list.
                Assert.Equal(new[] { 0, 0 }, probe.RemoveAll());
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void AValueTypedIntoTheObjectDetailsIsWrittenToTheControllerAndShownByItsWatch()
        {
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();

                string[] objects = probe.ExploreProfile(1001);
                probe.WatchObject("TempSetpoint");
                Assert.True(probe.WriteProperty("TempSetpoint", 85, "23.5"));

                Assert.Contains("SupplyTemp", objects);
                Assert.Contains("HvacMode", objects);
                // The type nodes show the names the object types have in the program (one name a value).
                Assert.Equal("AI,AO,AV,BV,MSV,Schedule,Calendar,File", string.Join(",", probe.TypeNodes()));
                BacDocObject setpoint = BacDocNetwork.Current.FindDevice(1001).FindObjectByName("TempSetpoint");
                Assert.Equal("23.5", setpoint.Properties[85]);
                // The watch polls the value back from the controller.
                Assert.Contains("23.5", probe.WatchedRow("TempSetpoint", "23.5"));
                // A value that is no number is refused and not written.
                Assert.False(probe.WriteProperty("TempSetpoint", 85, "-"));
                Assert.Equal("23.5", setpoint.Properties[85]);
                // Invalid value writes the invalid float, which the watch shows as such.
                probe.ClickPropertyMenu(85, "Invalid value");
                Assert.Contains("INVALID", probe.WatchedRow("TempSetpoint", "INVALID"));
                // Relinquish gives the present value back to the relinquish default.
                probe.ClickPropertyMenu(85, "Relinquish");
                Assert.Contains(setpoint.Properties[104], probe.WatchedRow("TempSetpoint", setpoint.Properties[104]));
                Assert.Equal(setpoint.Properties[104], setpoint.Properties[85]);
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void AnApplicationDownloadedFromTheControllerMenuIsUploadedBack()
        {
            // The network as the program finds it at its start: the FX15 holds no application yet.
            BacDocNetwork.Current = BacDocNetwork.CreateDefault();
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();
                string sample = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUSample.apd");
                string uploaded = Path.Combine(Path.GetTempPath(), "BACnetUIUpload.apd");
                File.Delete(uploaded);

                // An upload from a controller without application ends with an error and OK closes it.
                Assert.Equal("Error", probe.UploadApplication(1001, uploaded));
                // The shipped compatibility database finds the sample compatible with the FX15's firmware.
                Assert.Equal(new[] { "App compatibility compatible", "Download completed" }, probe.DownloadApplication(1001, sample));
                Assert.Equal("Upload: OK", probe.UploadApplication(1001, uploaded));

                // The .apd read back, merged with the controller's database: the same export and values; it loads.
                XmlDocument expected = new XmlDocument(), actual = new XmlDocument();
                expected.Load(sample);
                actual.Load(uploaded);
                Assert.Equal(expected.SelectSingleNode("//Export").InnerText, actual.SelectSingleNode("//Export").InnerText);
                Assert.Equal("21", ((XmlElement)actual.SelectSingleNode("//ApPoint[@Name='nciSetpoint']")).GetAttribute("Value"));
                Assert.Equal(BacDocNetwork.Current.FindDevice(1001).Files[2],
                    new CommProApplicationManager().BuildCommProApplicationBACnet(File.ReadAllBytes(uploaded)).ExportStream());
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void TheControllerMenuSynchronizesTheTimeRestartsAndRemovesTheController()
        {
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();
                BacDocDevice ahu = BacDocNetwork.Current.FindDevice(1001);
                ahu.DeviceObject.Properties[56] = "2000-01-01";

                probe.ClickControllerMenu(1001, "Time synchronization");
                probe.ClickControllerMenu(1001, "Reinitialize warm");

                Assert.Equal(DateTime.Now.ToString("yyyy-MM-dd"), ahu.DeviceObject.Properties[56]);
                Assert.Equal(1, ahu.LastReinitializeState);
                probe.ClickControllerMenu(1001, "Reinitialize cold");
                Assert.Equal(0, ahu.LastReinitializeState);
                probe.ClickControllerMenu(1001, "Remove selected device");
                Assert.Equal("1002,1004,2001/1002,1004,2001", probe.ControllerIds());
                Assert.True(probe.Exit());
            });
        }
    }
}
