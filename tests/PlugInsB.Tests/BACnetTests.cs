using System;
using System.IO;
using File = System.IO.File;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.UI.UserControls.TableDataGridView;
using PlugIns.Tests;
using Xunit;

namespace PlugInsB.Tests
{
    public class BACnetTests
    {
        /// <summary>
        /// The host's bacnet verb on the sample: in the BACnet window the user, with the device's name being edited,
        /// fast-maps the hardware points (the window stays; the sample's AI gives an Analog Input on nvoSupplyTemp) and
        /// the events (the HeatingMode event gives an Event Enrollment and its Notification Class, each shown by a
        /// click, the Multi-state Value EE_nciHvacMode by a mouse click, its RelinquishDefault not open to a click; the
        /// event's NotifyType list opened by a click, Event picked with the Down key; then, by the mouse and keys through X,
        /// the list clicked open and Alarm picked with Up, clicked open again and Event picked with Down), adds an Analog Value from its menu,
        /// links its Present Value to nviSpaceTemp, names it in the properties grid (a click, typed, Return; its row in
        /// the objects grid shows the name), finds its RelinquishDefault not open for typing, types its identifier
        /// 5 (a click on the cell, typed, Return), renames the Analog Input SupplyAI in the objects grid (a click on its
        /// name, F2, typed, Return), adds another Analog Value and removes it from its menu and closes with OK: the profile
        /// written keeps the objects once synchronized, and is documented (the Word stand-in's file) and compiled.
        /// </summary>
        [Fact]
        public void HardwarePointsAndEventsFastMappedAndAnAnalogValueLinkedInTheWindowAreSynchronizedDocumentedAndCompiled()
        {
            Host.WhenShown<Form>(form =>
            {
                JALBERIOGrid properties = Host.Find<JALBERIOGrid>(form, "grdBACnetProperties");
                JALBERIOGridRow name = properties.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is FXBACnetProperty && ((FXBACnetProperty)r.BoundItem).BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.ObjectName);
                properties.InnerGrid.CurrentCell = name.Cells[1];
                properties.InnerGrid.BeginEdit(true);
                // Fast map, Hardware points.
                ClickMenu(form, "mnuMapHwPoints");
                // Fast map, Events; a click on the event enrollment and on its notification class shows each.
                ClickMenu(form, "mnuMapEvents");
                JALBERIOGrid objects = Host.Find<JALBERIOGrid>(form, "grdBACnetProfile");
                foreach (JALBERIOGridRow row in objects.Rows.Cast<JALBERIOGridRow>().Where(r => r.BoundItem is IFXBACnetObject && new[] { eBACnetObjectTypes.EventEnrollment, eBACnetObjectTypes.NotificationClass }.Contains(((IFXBACnetObject)r.BoundItem).Type)).ToList())
                    objects.InnerGrid.CurrentCell = row.Cells[0];
                // A click on the event's Multi-state Value EE_nciHvacMode shows its properties.
                Click(objects, objects.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IFXBACnetObject && ((IFXBACnetObject)r.BoundItem).Type == eBACnetObjectTypes.MSV).Cells[0], 0x201);
                Assert.Contains(properties.Rows.Cast<JALBERIOGridRow>(), r => r.BoundItem is FXBACnetProperty && ((FXBACnetProperty)r.BoundItem).BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.NumberOfStates);
                Func<eBACnetPropertyIdentifier, DataGridViewCell> value = id => properties.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is FXBACnetProperty && ((FXBACnetProperty)r.BoundItem).BACnetPropertyIdentifier == (int)id).Cells[1];
                // Its RelinquishDefault clicked: not open (synchronize gives it the point's value).
                Click(properties, value(eBACnetPropertyIdentifier.RelinquishDefault), 0x201);
                Assert.False(properties.InnerGrid.IsCurrentCellInEditMode);
                // The event enrollment clicked, its NotifyType clicked: the list opens; Down picks Event, which it shows.
                Click(objects, objects.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IFXBACnetObject && ((IFXBACnetObject)r.BoundItem).Type == eBACnetObjectTypes.EventEnrollment).Cells[0], 0x201);
                Click(properties, value(eBACnetPropertyIdentifier.NotifyType), 0x201);
                Control list = properties.InnerGrid.EditingControl;
                WndProc.Invoke(list, new object[] { Message.Create(list.Handle, 0x100, (IntPtr)Keys.Down, IntPtr.Zero) });
                System.Windows.Forms.Application.DoEvents();
                Assert.Equal("Event", value(eBACnetPropertyIdentifier.NotifyType).Value);
                // Through X: the list clicked open, Up picks Alarm; clicked open again, Down picks Event (each shown once the rows are rebuilt).
                foreach (string pick in new[] { "Up Alarm", "Down Event" })
                {
                    DataGridViewCell notifyType = value(eBACnetPropertyIdentifier.NotifyType);
                    System.Drawing.Point at = properties.InnerGrid.PointToScreen(properties.InnerGrid.GetCellDisplayRectangle(notifyType.ColumnIndex, notifyType.RowIndex, false).Location);
                    Assert.True(X("mousemove " + (at.X + 20) + " " + (at.Y + 5) + " click 1", () => properties.InnerGrid.EditingControl is ComboBox && ((ComboBox)properties.InnerGrid.EditingControl).DroppedDown), pick);
                    Assert.True(X("key " + pick.Split(' ')[0], () => value(eBACnetPropertyIdentifier.NotifyType) != notifyType && (string)value(eBACnetPropertyIdentifier.NotifyType).Value == pick.Split(' ')[1]), pick);
                }

                // Right click on the Analog Value template, Add.
                Func<JALBERIOGridRow> template = () => objects.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IBACnetObjTemplate && ((IBACnetObjTemplate)r.BoundItem).Type == eBACnetObjectTypes.AV);
                RightClick(objects, template().Cells[0], "Add");
                // Its Present Value: the selection button, then nviSpaceTemp in the points window, OK.
                JALBERIOGridRow presentValue = properties.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is FXBACnetProperty && ((FXBACnetProperty)r.BoundItem).BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.PresentValue);
                DataGridViewCell button = presentValue.Cells.Cast<DataGridViewCell>().First(c => c is JALBERIOSelectionCell);
                WhenShown("FXPointFrm", points =>
                {
                    JALBERIOGrid grid = Host.Find<JALBERIOGrid>(points, "grdFXPoint");
                    JALBERIOGridRow point = grid.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IFXBACnetItem && ((IFXBACnetItem)r.BoundItem).Name == "nviSpaceTemp");
                    grid.InnerGrid.CurrentCell = point.Cells[0];
                    Host.Find<Button>(points, "btnOK").PerformClick();
                });
                typeof(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(properties.InnerGrid, new object[] {
                    new DataGridViewCellMouseEventArgs(button.ColumnIndex, presentValue.Index, button.Size.Width - 2, 5, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)) });
                Host.ThrowIfFailed();
                // Its name clicked, RoomTempAV typed, Return: the objects grid shows it as the Analog Value's name.
                Click(properties, properties.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is FXBACnetProperty && ((FXBACnetProperty)r.BoundItem).BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.ObjectName).Cells[1], 0x201);
                Control editor = properties.InnerGrid.EditingControl;
                foreach (char c in "RoomTempAV")
                    WndProc.Invoke(editor, new object[] { Message.Create(editor.Handle, 0x102, (IntPtr)c, IntPtr.Zero) });
                Message key = Message.Create(editor.Handle, 0x100, (IntPtr)Keys.Return, IntPtr.Zero);
                editor.PreProcessControlMessage(ref key);
                Assert.False(properties.InnerGrid.IsCurrentCellInEditMode);
                Assert.Equal("RoomTempAV", objects.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IFXBACnetObject && ((IFXBACnetObject)r.BoundItem).Type == eBACnetObjectTypes.AV).Cells[0].Value);
                // Its RelinquishDefault clicked, 2 typed: not open for typing (synchronize gives it the linked item's default).
                Click(properties, properties.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is FXBACnetProperty && ((FXBACnetProperty)r.BoundItem).BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.RelinquishDefault).Cells[1], 0x201);
                WndProc.Invoke(properties.InnerGrid, new object[] { Message.Create(properties.InnerGrid.Handle, 0x102, (IntPtr)'2', IntPtr.Zero) });
                Assert.False(properties.InnerGrid.IsCurrentCellInEditMode);
                // Its identifier clicked, 5 typed, Return.
                Click(objects, objects.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IFXBACnetObject && ((IFXBACnetObject)r.BoundItem).Type == eBACnetObjectTypes.AV).Cells[1], 0x201);
                editor = objects.InnerGrid.EditingControl;
                WndProc.Invoke(editor, new object[] { Message.Create(editor.Handle, 0x102, (IntPtr)'5', IntPtr.Zero) });
                key = Message.Create(editor.Handle, 0x100, (IntPtr)Keys.Return, IntPtr.Zero);
                editor.PreProcessControlMessage(ref key);
                // The Analog Input's name clicked, F2, SupplyAI typed over it, Return.
                Click(objects, objects.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IFXBACnetObject && ((IFXBACnetObject)r.BoundItem).Type == eBACnetObjectTypes.AI).Cells[0], 0x201);
                WndProc.Invoke(objects.InnerGrid, new object[] { Message.Create(objects.InnerGrid.Handle, 0x100, (IntPtr)Keys.F2, IntPtr.Zero) });
                editor = objects.InnerGrid.EditingControl;
                foreach (char c in "SupplyAI")
                    WndProc.Invoke(editor, new object[] { Message.Create(editor.Handle, 0x102, (IntPtr)c, IntPtr.Zero) });
                key = Message.Create(editor.Handle, 0x100, (IntPtr)Keys.Return, IntPtr.Zero);
                editor.PreProcessControlMessage(ref key);
                RightClick(objects, template().Cells[0], "Add");
                RightClick(objects, objects.Rows.Cast<JALBERIOGridRow>().Last(r => r.BoundItem is IFXBACnetObject && ((IFXBACnetObject)r.BoundItem).Type == eBACnetObjectTypes.AV).Cells[0], "Remove");

                Host.Find<Button>(form, "btnOk").PerformClick();
            });
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            string profile = Path.Combine(folder, "bacnet.xml"), doc = Path.Combine(folder, "bacnet.doc"), code = Path.Combine(folder, "bacnet.txt");
            Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "bacnet", Path.Combine(Host.DataPath, "Samples", "AHUSample.apd"), "-", profile, doc, code }));
            Host.ThrowIfFailed();

            // Once synchronized, the Analog Input of the AI's output nvoSupplyTemp, with the AI's high limit as its
            // maximum value, and the Analog Value linked to nviSpaceTemp.
            string xml = File.ReadAllText(profile);
            Assert.Equal(@"PGeneric_Profile\NVS\NV2", Select(xml, "BACnetProfile/Objs/Obj[@Id='0']/Props/Prop[@Id='85']/@FXItmKey"));
            Assert.Equal("120", Select(xml, "BACnetProfile/Objs/Obj[@Id='0']/Props/Prop[@Id='65']/@Value"));
            Assert.Equal("SupplyAI", Select(xml, "BACnetProfile/Objs/Obj[@Id='0']/Props/Prop[@Id='77']/@Value"));
            Assert.Equal(@"PGeneric_Profile\NVS\NV1", Select(xml, "BACnetProfile/Objs/Obj[@Id='2']/Props/Prop[@Id='85']/@FXItmKey"));
            Assert.Equal("RoomTempAV", Select(xml, "BACnetProfile/Objs/Obj[@Id='2']/Props/Prop[@Id='77']/@Value"));
            Assert.Equal("5", Select(xml, "BACnetProfile/Objs/Obj[@Id='2']/Props/Prop[@Id='75']/@Value"));
            Assert.Null(Select(xml, "BACnetProfile/Objs/Obj[@Id='2'][2]/@Id"));
            Assert.Equal("EE_nciHvacMode", Select(xml, "BACnetProfile/Objs/Obj[@Id='19']/Props/Prop[@Id='77']/@Value"));
            Assert.Equal("1", Select(xml, "BACnetProfile/Objs/Obj[@Id='9']/Props/Prop[@Id='72']/@Value"));
            Assert.Contains("nvoSupplyTemp", File.ReadAllText(doc));
            Assert.Contains("nviSpaceTemp", File.ReadAllText(doc));
            Assert.Contains("RoomTempAV", File.ReadAllText(doc));
            // The objects' names (SupplyAI, RoomTempAV, HeatingMode, NC_AckNotRequired) in the string area (UTF-16).
            Assert.Matches("^[0-9A-F]+$", File.ReadAllText(code));
            Assert.Contains("0053007500700070006C007900410049", File.ReadAllText(code));
            Assert.Contains("0052006F006F006D00540065006D007000410056", File.ReadAllText(code));
            Assert.Contains("00480065006100740069006E0067004D006F00640065", File.ReadAllText(code));
            Assert.Contains("004E0043005F00410063006B004E006F007400520065007100750069007200650064", File.ReadAllText(code));
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// The form's Fast map menu clicked open, then its item of that name clicked, which must be enabled and shown.
        /// </summary>
        static void ClickMenu(Form form, string item)
        {
            FieldInfo view = typeof(DevComponents.DotNetBar.BaseItem).GetField("m_View", BindingFlags.NonPublic | BindingFlags.Instance);
            DevComponents.DotNetBar.BaseItem menuItem = (DevComponents.DotNetBar.BaseItem)form.GetType().GetField(item, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            ((ToolStripItem)view.GetValue(menuItem.Parent)).PerformClick();
            ToolStripItem click = (ToolStripItem)view.GetValue(menuItem);
            Assert.True(click.Enabled && click.Available, item);
            click.PerformClick();
        }

        /// <summary>
        /// The user's mouse or keys through X (xdotool with these arguments), then the window's messages handled until
        /// done holds, 5 seconds at most.
        /// </summary>
        static bool X(string xdotool, Func<bool> done)
        {
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("xdotool", xdotool) { UseShellExecute = false }).WaitForExit();
            for (DateTime start = DateTime.Now; !done() && DateTime.Now - start < TimeSpan.FromSeconds(5); System.Threading.Thread.Sleep(20))
                System.Windows.Forms.Application.DoEvents();
            return done();
        }

        static readonly MethodInfo WndProc = typeof(Control).GetMethod("WndProc", BindingFlags.NonPublic | BindingFlags.Instance);

        /// <summary>
        /// The user's click on the cell: the button's down and up messages (down: 0x201 left, 0x204 right).
        /// </summary>
        static void Click(JALBERIOGrid grid, DataGridViewCell cell, int down)
        {
            System.Drawing.Rectangle at = grid.InnerGrid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, false);
            foreach (int message in new[] { down, down + 1 })
                WndProc.Invoke(grid.InnerGrid, new object[] { Message.Create(grid.InnerGrid.Handle, message,
                    (IntPtr)(message == down ? (down == 0x201 ? 1 : 2) : 0), (IntPtr)((at.Y + 5) << 16 | at.X + 5)) });
        }

        /// <summary>
        /// The user's right click on the cell, then the named item of the menu that opened.
        /// </summary>
        static void RightClick(JALBERIOGrid grid, DataGridViewCell cell, string item)
        {
            Click(grid, cell, 0x204);
            Assert.True(cell.ContextMenuStrip.Visible, item);
            cell.ContextMenuStrip.Items[item].PerformClick();
        }

        static string Select(string xml, string path)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            XmlNode node = doc.SelectSingleNode(path);
            return node != null ? node.Value : null;
        }

        /// <summary>
        /// Runs action on the open form of this name (the plug-in's dialogs are internal) once it is shown.
        /// </summary>
        static void WhenShown(string name, System.Action<Form> action)
        {
            Timer timer = new Timer();
            timer.Interval = 100;
            timer.Tick += delegate
            {
                Form form = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == name && f.Visible);
                if (form != null)
                {
                    timer.Stop();
                    action(form);
                }
            };
            timer.Start();
        }
    }
}
