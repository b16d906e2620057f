using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using JALBERIOBacDocLib;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Graphics;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView;
using Xunit;

namespace BACnetUI.Tests
{
    public partial class MainWindowProbe
    {
        private readonly Dictionary<Form, DateTime> _fileDialogs = new Dictionary<Form, DateTime>();

        public IEngineManager Engine
        {
            get { return (IEngineManager)_field(_field(_form, "_uiNetworkManager"), "_engineManager"); }
        }

        /// <summary>
        /// Mono's open/save dialog: once it has listed its folder (a worker thread that calls back into
        /// the dialog), it is sent to the file's folder with the file's name; once that folder is
        /// listed, Open/Save is pressed. False for any other dialog. The caller keeps the dialogs seen
        /// (the P2P plug-in's driver answers its own this way).
        /// </summary>
        internal static bool AnswerFileDialog(Dictionary<Form, DateTime> fileDialogs, Form dialog, string path)
        {
            if (dialog.GetType().Name != "DialogForm")
                return false;
            if (!fileDialogs.ContainsKey(dialog))
                fileDialogs[dialog] = DateTime.Now;
            BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic;
            object owner = dialog.GetType().GetField("owner", flags).GetValue(dialog);
            object view = typeof(FileDialog).GetField("mwfFileView", flags).GetValue(owner);
            object vfs = view.GetType().GetField("vfs", flags).GetValue(view);
            Thread worker = (Thread)vfs.GetType().GetField("worker", flags).GetValue(vfs);
            if ((DateTime.Now - fileDialogs[dialog]).TotalMilliseconds > 300 && (worker == null || !worker.IsAlive))
            {
                if (fileDialogs[dialog] != DateTime.MinValue.AddYears(1))
                {
                    typeof(FileDialog).GetMethod("SetFileAndDirectory", flags).Invoke(owner, new object[] { path });
                    fileDialogs[dialog] = DateTime.MinValue.AddYears(1);
                }
                else
                    dialog.BeginInvoke(new MethodInvoker(((Button)typeof(FileDialog).GetField("openSaveButton", flags).GetValue(owner)).PerformClick));
            }
            return true;
        }

        /// <summary>
        /// A menu bar item; its file dialog gets the path, the session load form is closed with its OK
        /// once the load ended, any other box is noted and closed with OK.
        /// </summary>
        public List<string> ClickMenu(string menuItem, string path)
        {
            _seen.Clear();
            _answer(delegate(Form dialog)
            {
                if (dialog.GetType().Name == "frmSession")
                {
                    Button ok = (Button)_find(dialog, "btnOk_Abort");
                    if (ok.Enabled && Convert.ToString(ok.Tag) == "KEY_OK")
                    {
                        _seen.Add("frmSession:" + string.Join("|", _all<ListView>(dialog).First().Items.Cast<ListViewItem>().Select(i => i.Text)));
                        _click(dialog, "btnOk_Abort");
                    }
                }
                else if (!AnswerFileDialog(_fileDialogs, dialog, path))
                {
                    _seen.Add(dialog.GetType().Name + ":" + dialog.Text);
                    dialog.DialogResult = DialogResult.OK;
                }
            }, menuItem);
            return new List<string>(_seen);
        }

        /// <summary>Tools > Settings: the write priority typed and OK.</summary>
        public void ChangeWritePriority(int priority)
        {
            _answer(delegate(Form dialog)
            {
                if (dialog.GetType().Name == "FrmSettings")
                {
                    ((NumericUpDown)_find(dialog, "_nudWritePriority")).Value = priority;
                    _click(dialog, "btOk");
                }
                else
                    dialog.DialogResult = DialogResult.OK;
            }, "_mnuBarKEY_SETTINGS");
        }

        /// <summary>About: the version shown, then OK.</summary>
        public string About()
        {
            string version = null;
            _answer(delegate(Form dialog)
            {
                version = _find(dialog, "_lblVersion").Text;
                _click(dialog, "_btnOK");
            }, "_mnuBarKEY_ABOUT_INFO");
            return version;
        }

        /// <summary>Controller menu > Rename: the name typed into the label the network view opens, then Enter.</summary>
        public string Rename(int deviceId, string name)
        {
            ClickControllerMenu(deviceId, "Rename");
            ControllerListViewItem item = _controllerItem(deviceId);
            object items = _field(item.ListView, "item_control");
            TextBox box = (TextBox)_field(items, "edit_text_box");
            box.Text = name;
            PressKey(box, Keys.Return);
            return item.Text;
        }

        /// <summary>The key pressed on the control as X11 delivers it: its key-down message posted, translated to its character by the message loop.</summary>
        public static void PressKey(Control control, Keys key)
        {
            _post(control, 0x100, (int)key, 0);
        }

        /// <summary>A left click on the controller in the network view, as X11 delivers it to the view's items.</summary>
        public void ClickController(int deviceId)
        {
            ControllerListViewItem item = _controllerItem(deviceId);
            Control items = (Control)_field(item.ListView, "item_control");
            System.Drawing.Point p = items.PointToClient(item.ListView.PointToScreen(item.Bounds.Location));
            _post(items, 0x201, 1, ((p.Y + 4) << 16) | (p.X + 4));
            _post(items, 0x202, 0, ((p.Y + 4) << 16) | (p.X + 4));
        }

        private static void _post(Control control, int message, int wParam, int lParam)
        {
            Type xplat = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI");
            Type msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
            xplat.GetMethod("PostMessage", BindingFlags.NonPublic | BindingFlags.Static, null, new[] { typeof(IntPtr), msg, typeof(IntPtr), typeof(IntPtr) }, null)
                .Invoke(null, new object[] { control.Handle, Enum.ToObject(msg, message), (IntPtr)wParam, (IntPtr)lParam });
            _pump(10);
        }

        /// <summary>
        /// The status bar's logger: its lines, then its Save button (the file dialog gets the path)
        /// and its Clear button; gives the lines, the file written and the lines left.
        /// </summary>
        public string[] SaveAndClearLogger(string path)
        {
            ToolStrip bar = _all<ToolStrip>(_form).First(s => s.Items.OfType<ToolStripComboBox>().Any(c => c.Name == "cmbLogger"));
            ToolStripComboBox logger = bar.Items.OfType<ToolStripComboBox>().First(c => c.Name == "cmbLogger");
            int index = bar.Items.IndexOf(logger);
            string shown = string.Concat(logger.Items.Cast<object>());
            _answer(delegate(Form dialog) { if (!AnswerFileDialog(_fileDialogs, dialog, path)) dialog.DialogResult = DialogResult.OK; }, null, bar.Items[index + 1]);
            bar.Items[index + 2].PerformClick();
            return new[] { shown, File.Exists(path) ? File.ReadAllText(path) : null, string.Concat(logger.Items.Cast<object>()) };
        }

        /// <summary>Window menu: the pane's item clicked (shows or hides it); gives whether it is checked (shown).</summary>
        public bool ToggleWindow(string name)
        {
            ToolStripMenuItem item = (ToolStripMenuItem)_findItem(_form, "_WinMnu" + name);
            item.PerformClick();
            _pump(5);
            return item.Checked;
        }

        public bool WindowShown(string name)
        {
            return ((ToolStripMenuItem)_findItem(_form, "_WinMnu" + name)).Checked;
        }

        /// <summary>
        /// Controller menu Firmware > Download: the file dialog gets the path, the progress form is
        /// started and closed with OK once the controller is done (questions answered Yes).
        /// </summary>
        public void DownloadFirmware(int deviceId, string path)
        {
            bool started = false;
            ClickControllerMenu(deviceId, "Firmware/Download", delegate(Form dialog)
            {
                if (AnswerFileDialog(_fileDialogs, dialog, path))
                    return;
                if (dialog.GetType().Name != "FrmDownloadAppProgress")
                {
                    _seen.Add(dialog.GetType().Name + ":" + dialog.Text);
                    dialog.DialogResult = DialogResult.Yes;
                }
                else if (!started || _find(dialog, "btOk").Enabled)
                {
                    started = true;
                    _click(dialog, "btOk");
                }
            });
        }

        /// <summary>
        /// Tools > Box Flow Test: Next on the wizard's first page, the VMA controllers its network page
        /// lists and Next there (all ticked), the wait form that reads their test tables, on the start
        /// mode page its rows and the test parameters read, Next there and on the parameters page; the
        /// testing page starts the test and polls it until Next comes up (the end message answered),
        /// then the results page's row and Finish there.
        /// </summary>
        public List<string> BoxFlowTest()
        {
            List<string> seen = new List<string>();
            _answer(delegate(Form dialog)
            {
                string page = dialog.GetType().Name;
                if (seen.Contains(page) && page != "MessageBoxForm")
                {
                    if (page == "FxVMAsTestingForm" && _find(dialog, "_btnGo").Enabled)
                        _click(dialog, "_btnGo");
                    return;
                }
                seen.Add(page);
                if (page == "MessageBoxForm")
                {
                    seen[seen.Count - 1] += ":" + dialog.Text;
                    dialog.DialogResult = DialogResult.OK;
                    return;
                }
                DataGridView grid = _all<DataGridView>(dialog).FirstOrDefault();
                if (page == "NetworkForm")
                    seen.AddRange(grid.Rows.Cast<DataGridViewRow>().Select(r => "device:" + Convert.ToString(r.Cells[1].Value)));
                else if (page == "FxVMAsStartModeForm" || page == "FxVMAsResultsForm")
                    seen.AddRange(grid.Rows.Cast<DataGridViewRow>().Select(r => "row:" + string.Join(",", r.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)))));
                if (page == "FxVMAsStartModeForm")
                {
                    IFxVMAWizardManager wizard = (IFxVMAWizardManager)_field(dialog, "_wizardManager");
                    IBoxFlowTestParams read = wizard.IFxVMADeviceDatas()[0].IBoxFlowTestObjects[0].BoxFlowTestParams;
                    seen.Add(string.Format("steps={0} stroke={1} hysteresis={2} mode={3} settling={4} eff={5}", read.TestSteps,
                        read.TestStrokeTime, (int)read.TestHysteresis, (int)read.StartingMode, read.SettlingTime, read.EffStrokeTime));
                }
                if (page != "FrmVMAsWait" && page != "FxVMAsTestingForm")
                    _click(dialog, "_btnGo");
            }, "_mnuBarKEY_BOX_FLOW_TEST");
            return seen;
        }

        /// <summary>The objects of the object watch grid.</summary>
        public string[] WatchedObjects()
        {
            return _all<DataGridView>(_form).SelectMany(g => g.Rows.Cast<DataGridViewRow>())
                .Where(r => r.GetType().Name.StartsWith("WatchedObjectData"))
                .Select(r => ((ICommProObject)r.GetType().GetProperty("Object").GetValue(r)).Name()).ToArray();
        }

        /// <summary>A right click on the device watch grid, then Export of its menu (if enabled); the file dialog gets the path.</summary>
        public void ExportDeviceWatch(string path)
        {
            DataGridView grid = _all<DataGridView>(_form).First(g => g.GetType().Name == "DeviceDataGridView");
            _clickAt(grid, new Point(grid.Width / 2, grid.Height - 5), MouseButtons.Right);
            ToolStripItem export = ((ContextMenuStrip)_field(_field(grid, "_ctxMenu"), "_cxMenu")).Items.Cast<ToolStripItem>().First(i => i.Text == "Device watch export");
            if (export.Enabled)
                _answer(delegate(Form dialog) { if (!AnswerFileDialog(_fileDialogs, dialog, path)) dialog.DialogResult = DialogResult.OK; }, null, export);
        }

        /// <summary>
        /// Selects the object in the profile tree (null: the controller in the network view) and gives
        /// the rows of the object details grid as "property id=value", once they show the object and
        /// no row but the priority array (read on a later selection) shows "-" any more, or after 15 s.
        /// </summary>
        public string[] Details(string objectName = null, int deviceId = 0)
        {
            if (objectName == null)
                _selectController(deviceId);
            else
            {
                TreeNode node = _objectNodes().First(n => n.Object.Name() == objectName);
                node.TreeView.SelectedNode = node;
            }
            string shown = objectName == null ? "75=" + deviceId : "77=" + objectName;
            string[] rows = new string[0];
            for (int i = 0; i < 750 && (!rows.Contains(shown) || rows.Any(r => r.EndsWith("=-") && !r.StartsWith("87="))); i++)
            {
                _pump(1);
                rows = _all<DataGridView>(_form).SelectMany(g => g.Rows.OfType<BACnetGridRow>())
                    .Select(r => r.UIBaseRowData.BACnetProperty.BACnetPropertyIdentifier + "=" + Convert.ToString(r.Cells[1].Value).Trim()).ToArray();
            }
            return rows;
        }

        /// <summary>The header texts of the device watch grid and its rows' first cells.</summary>
        public string[] DeviceWatch()
        {
            DataGridView grid = _all<DataGridView>(_form).First(g => g.GetType().Name == "DeviceDataGridView");
            return grid.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText)
                .Concat(grid.Rows.Cast<DataGridViewRow>().Select(r => "row:" + Convert.ToString(r.Cells[0].Value))).ToArray();
        }
    }

    public class MainWindowJobsTests
    {
        [Fact]
        public void AFirmwareFileDownloadedFromTheControllerMenuReachesTheControllersFirmwareFile()
        {
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();
                string firmware = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15Firmware.a37");
                byte[] image = new JALBERIO.CommPro.Device.Motorola.MotorolaInterpreter().GetByteArray(firmware, false);

                probe.DownloadFirmware(1001, firmware);

                // The controller's file 1 holds the image behind its length and checksum.
                byte[] file = BacDocNetwork.Current.FindDevice(1001).GetFile(1);
                Assert.Equal(image.Length + 8, file.Length);
                Assert.Equal(image, file.Skip(8).ToArray());
                Assert.Equal(new byte[] { 0, 0, (byte)(image.Length >> 8), (byte)image.Length }, file.Take(4).ToArray());
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void ADeviceTemplateDefinedOnAControllerIsSavedLoadedAndApplied()
        {
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();
                string template = _temp("bcnttem");
                probe.ExploreProfile(1001);

                probe.ClickControllerMenu(1001, "Define device template");
                probe.WatchObject("TempSetpoint", "Add single device watch");
                probe.ClickMenu("_mnuBarKEY_DEVICE_TEMPLATE_SAVE", template);
                probe.ClickMenu("_mnuBarKEY_DEVICE_TEMPLATE_LOAD", template);
                string[] loaded = probe.DeviceWatch();
                probe.ClickControllerMenu(1001, "Apply device template");
                string export = _temp("xls");
                probe.ExportDeviceWatch(export);

                Assert.Contains("TempSetpoint", File.ReadAllText(template));
                Assert.Contains(loaded, c => c.StartsWith("TempSetpoint"));
                Assert.Contains(probe.DeviceWatch(), c => c.StartsWith("TempSetpoint"));
                Assert.Equal(1, probe.DeviceWatch().Count(c => c.StartsWith("row:")));
                // The export: the grid's headers and its row, tab separated (the controller's value of TempSetpoint).
                string[] exported = File.ReadAllLines(export);
                Assert.StartsWith("\"Device_name\"\t\"Device_address\"\t\"TempSetpoint_In_", exported[0]);
                Assert.Equal("\"FX15 (1)\"\t\"1\"\t\"" + BacDocNetwork.Current.FindDevice(1001).FindObjectByName("TempSetpoint").Properties[85] + "\"", exported[1]);
                // Remove device template takes the controller off the device watch again.
                probe.ClickControllerMenu(1001, "Remove device template");
                Assert.Equal(0, probe.DeviceWatch().Count(c => c.StartsWith("row:")));
                File.Delete(template);
                File.Delete(export);
                Assert.True(probe.Exit());
            });
        }

        private static void _run(Action<MainWindowProbe> job)
        {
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

        private static string _temp(string name)
        {
            return Path.Combine(Path.GetTempPath(), "BACnetUI." + Guid.NewGuid().ToString("N") + "." + name);
        }

        [Fact]
        public void SelectedObjectsAndTheControllerShowThePropertiesReadFromTheController()
        {
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();
                probe.ExploreProfile(1001);

                // What the program's object templates read: the range of the analog input and output, the
                // value's units, the file's kind and size, the device's object list (read on selecting it).
                Assert.Subset(new HashSet<string>(probe.Details("SupplyTemp")), new HashSet<string> { "85=21.5", "69=-40", "65=120" });
                Assert.Subset(new HashSet<string>(probe.Details("ValveCmd")), new HashSet<string> { "69=0", "65=100", "104=0" });
                Assert.Subset(new HashSet<string>(probe.Details("TempSetpoint")), new HashSet<string> { "104=20", "117=degrees Celsius" });
                Assert.Subset(new HashSet<string>(probe.Details("Firmware")), new HashSet<string> { "77=Firmware", "43=Firmware", "42=0" });
                Assert.DoesNotContain("76=-", probe.Details(deviceId: 1001));
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void AboutShowsTheProgramVersionAndSettingsGoToTheEngine()
        {
            _run(probe =>
            {
                probe.Start();

                Assert.Equal("Version " + typeof(JALBERIO.FXCommProBacNet.UI.Application.Forms.MainForm).Assembly.GetName().Version, probe.About());
                probe.ChangeWritePriority(9);
                Assert.Equal(9, probe.Engine.ObjectManager.Parameters.WritePropertyPriority);
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void TheBoxFlowTestWizardReadsTheVMAsParametersRunsItsTestAndShowsTheResult()
        {
            // The started network holds a VMA (family 0x0A01 of FxVMAConfigFile.xml) at address 4 besides the FX controllers.
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();

                List<string> seen = probe.BoxFlowTest().Where(p => p != "FrmVMAsWait").ToList();

                // Only the VMA is listed, named by its family; its table's inputs give the parameters (5 steps,
                // 90 s stroke, one way, starting closed, settling 30 s instead of the file's 10).
                Assert.Equal(new[] { "Mainform", "NetworkForm", "device:FX VMA (4)", "FxVMAsStartModeForm",
                    "row:FX VMA (4),4," + ActuatorStartingMode.Close + ",", "steps=5 stroke=90 hysteresis=0 mode=1 settling=30 eff=90",
                    "FxVMAsTestParamsForm", "FxVMAsTestingForm" }, seen.Take(8));
                // The test ran on the VMA until it reported done (its end message answered); the results page
                // shows the flow of each step of its result (rated 100 l/s over 5 steps); test enable off again.
                Assert.Equal(new[] { "MessageBoxForm:Box Flow Test", "FxVMAsResultsForm",
                    "row:FX VMA (4),4,0,20,40,60,80,100,100," + BoxFlowTestStatus.eAtSetpoint + "," }, seen.Skip(8));
                Assert.Equal(new byte[] { 0 }, BacDocNetwork.Current.FindDevice(1004).CustomPoints["FFFFFFFF:200100"]);
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void RenameAndTheLoggerSaveAndClearFromTheirMenus()
        {
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();
                string log = _temp("txt"), session = _temp("bcntses");

                // A click on the selected controller opens its name; a click on another ends that unchanged.
                string name = probe.Engine.NetworkManager.ControllerList().First(c => c.DeviceId == 1001).Name;
                probe.ClickController(1001);
                probe.ClickController(1001);
                probe.ClickController(1002);
                Assert.Equal(name, probe.Engine.NetworkManager.ControllerList().First(c => c.DeviceId == 1001).Name);
                Assert.Equal("Air handler", probe.Rename(1001, "Air handler"));
                Assert.Equal("Air handler", probe.Engine.NetworkManager.ControllerList().First(c => c.DeviceId == 1001).Name);
                probe.ClickMenu("_mnuBarKEY_SAVE_SESSION", session);
                Assert.Contains("\"Air handler\"", File.ReadAllText(session));
                File.Delete(session);
                string[] logger = probe.SaveAndClearLogger(log);
                Assert.NotEqual("", logger[0]);
                Assert.Equal(logger[0], logger[1]);
                Assert.Equal("", logger[2]);
                File.Delete(log);
                Assert.True(probe.Exit());
            });
        }

        [Fact]
        public void ASavedSessionLoadsBackItsControllers()
        {
            _run(probe =>
            {
                probe.Start();
                probe.OpenConnectionAndScan();
                string session = _temp("bcntses");

                probe.ExploreProfile(1001);
                probe.WatchObject("TempSetpoint");
                // The layout goes with the session: a pane hidden when it is saved is hidden again by the load.
                Assert.False(probe.ToggleWindow("Watch view"));
                probe.ClickMenu("_mnuBarKEY_SAVE_SESSION", session);
                Assert.True(probe.ToggleWindow("Watch view"));
                probe.RemoveAll();
                List<string> seen = probe.ClickMenu("_mnuBarKEY_LOAD_SESSION", session);

                Assert.Contains(seen, s => s.StartsWith("frmSession:"));
                Assert.Contains("<Layout>", File.ReadAllText(session));
                Assert.Equal("1001,1002,1004,2001/1001,1002,1004,2001", probe.ControllerIds());
                Assert.False(probe.WindowShown("Watch view"));
                Assert.Equal(new[] { "TempSetpoint" }, probe.WatchedObjects());
                File.Delete(session);
                Assert.True(probe.Exit());
            });
        }
    }
}
