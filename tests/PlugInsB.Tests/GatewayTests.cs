using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.FX.Devices.Gateway;
using JALBERIO.FX.Interop.Gateway;
using JALBERIO.FX.UI.Gateway;
using JALBERIO.UI.UserControls.TableDataGridView;
using PlugIns.Tests;
using Xunit;

// The plug-ins' windows share the UI thread's open forms; the database objects are process-wide singletons.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PlugInsB.Tests
{
    public class GatewayTests
    {
        /// <summary>
        /// A DX-9100 of the .apd goes to FX Builder's XML (LoadGatewayXml), the gateway window edits it (Select All on
        /// the AI2 module, OK) and its XML goes back to the .apd (SaveGatewayXml) with the selection and the objects.
        /// </summary>
        [Fact]
        public void GatewayWindowSelectsAModuleAndTheXmlGoesBackToTheApd()
        {
            GatewayInterop gateway = new GatewayInterop();
            gateway.Init(Host.DataPath, "SI", "FX15", "V2_0");
            string fxBuilderXml = gateway.LoadGatewayXml("<GwDev Key='K1' Name='DX1' Protocol='Sys91' Type='DX' Address='5'><GwPoints /></GwDev>");
            Assert.Equal("0", Attribute(fxBuilderXml, "GwDev/GwPoints/GwPoint[@Name='AI2']/GwAtts/GwAtt[@Name='AI2_AI']", "Selected"));

            frmGatewayPlugin form = new frmGatewayPlugin(fxBuilderXml, "Sys91", "DX", "K1", Host.DataPath, "SI", "FX15", "V2_0");
            form.Show();
            Application.DoEvents();
            JALBERIOGrid grid = Host.Find<JALBERIOGrid>(form, "jalberioGridDev");
            JALBERIOGridRow module = grid.Rows.Cast<JALBERIOGridRow>().Single(r => r.BoundItem is GatewayPoint && ((GatewayPoint)r.BoundItem).ShortName == "AI2");
            // The user right-clicks the module and picks Select All.
            typeof(DataGridView).GetMethod("OnCellMouseDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(grid.InnerGrid,
                new object[] { new DataGridViewCellMouseEventArgs(0, module.Index, 5, 5, new MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)) });
            ((ToolStripMenuItem)typeof(frmGatewayPlugin).GetField("mnuSelectAll", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(form)).PerformClick();
            Host.Find<Button>(form, "btOk").PerformClick();
            Assert.Equal(DialogResult.OK, form.DialogResult);
            string edited = ((IFormGateway)form).Gateway;
            form.Dispose();

            // The module's attributes are selected and placed in the gateway object.
            Assert.Equal("1", Attribute(edited, "GwDev/GwPoints/GwPoint[@Name='AI2']/GwAtts/GwAtt[@Name='AI2_AI']", "Selected"));
            Assert.Equal("1", Attribute(edited, "GwDev/GwPoints/GwPoint[@Name='AI2']/GwAtts/GwAtt[@Name='AI2_AI']", "GwObjID"));

            XmlDocument apd = new XmlDocument();
            apd.LoadXml(gateway.SaveGatewayXml(edited, 5));
            Assert.Equal(new[] { "DX1", "5", "DX" }, new[] { "Name", "Address", "Type" }.Select(a => apd.DocumentElement.GetAttribute(a)));
            // Back from the .apd the module keeps its selection.
            Assert.Equal("1", Attribute(gateway.LoadGatewayXml(apd.OuterXml), "GwDev/GwPoints/GwPoint[@Name='AI2']/GwAtts/GwAtt[@Name='AI2_AI']", "Selected"));
        }

        /// <summary>
        /// An N2Open device made from a PRN file (the gateway window's PRN menu): a point per PRN point, named by the
        /// file's header; XML back for FX Builder. The host's gateway verb on the sample gives FX Builder's XML of its
        /// N2 Open VAV1, whose gateway window on the sample's FX15 (V2_0, firmware type 1) hides the Write Cmd column.
        /// </summary>
        [Fact]
        public void N2OpenDeviceComesFromThePrnFile()
        {
            new GatewayInterop().Init(Host.DataPath, "SI", "FX15", "V2_0");
            GWPlugInManager manager = new GWPlugInManager(Host.DataPath, "SI", "FX15", "V2_0");
            Assert.True(manager.CreateN2DeviceFromTemplate("K3", System.IO.Path.Combine(Host.DataPath, "Samples", "FX15.PRN")));

            Assert.Equal("FX15", manager.GwDevice.DeviceName);
            Assert.Equal(new[] { "ISPCTemp", "OSPPLYTM", "OVLVePos", "PSTPoint", "PHVCMode" },
                manager.GwDevice.Points.Select(p => p.ShortName));
            XmlNode saved = manager.SaveGatewayDeviceForFxBuilder();
            // The analog data points (ADF, ADI) get the attributes of their region in the gateway database.
            Assert.Equal(new[] { "ISPCTemp_STAT", "ISPCTemp_CV" }, manager.GwDevice.Points[0].Attributes.Select(a => a.ShortName));
            Assert.Equal("N2Open", saved.Attributes["Protocol"].Value);

            XmlDocument gateways = GatewayVerb("AHUSampleGateway.apd", PressOk());
            frmGatewayPlugin form = new frmGatewayPlugin(gateways.SelectSingleNode("Gateways/Gateway[GwDev/@Name='VAV1']").OuterXml, "N2Open", "", "GwVAV1", Host.DataPath, "SI", "FX15", "V2_0");
            form.Show();
            Application.DoEvents();
            DataGridViewColumn command = Host.Find<JALBERIOGrid>(form, "jalberioGridDev").InnerGrid.Columns[5];
            Assert.Equal(new object[] { "Write Cmd", false }, new object[] { command.HeaderText, command.Visible });
            form.Dispose();
        }

        /// <summary>
        /// The README's gateway verb opens the gateway window on each device of the sample: on DX1 the user opens the
        /// Analog input 2 module (its glyph), ticks Use of AI2_AI and clicks OK (mouse), and OK on VAV1; the gateway
        /// XML written keeps AI2_AI selected in a gateway object.
        /// </summary>
        [Fact]
        public void GatewayVerbOpensTheWindowAndAPointTickedThereIsWritten()
        {
            XmlDocument gateways = GatewayVerb("GatewaySampleOld.apd", PressOk(form =>
            {
                JALBERIOGrid grid = Host.Find<JALBERIOGrid>(form, "jalberioGridDev");
                JALBERIOGridRow module = grid.Rows.Cast<JALBERIOGridRow>().Single(r => r.BoundItem is GatewayPoint && ((GatewayPoint)r.BoundItem).ShortName == "AI2");
                Rectangle cell = grid.InnerGrid.GetCellDisplayRectangle(0, module.Index, false);
                Click(grid.InnerGrid, new Rectangle(cell.X + 20 * module.IndentationLevel, cell.Y, 18, cell.Height));
                JALBERIOGridRow point = grid.Rows.Cast<JALBERIOGridRow>().Single(r => r.BoundItem is GatewayDeviceAttribute && ((GatewayDeviceAttribute)r.BoundItem).ShortName == "AI2_AI");
                Until(() => point.Visible);
                Click(grid.InnerGrid, grid.InnerGrid.GetCellDisplayRectangle(1, point.Index, false));
                Until(() => ((GatewayDeviceAttribute)point.BoundItem).Selected);
                // OK shows: in the window's client area, nothing over it.
                Button ok = Host.Find<Button>(form, "btOk");
                Assert.Same(ok, ok.Parent.GetChildAtPoint(new Point(ok.Left + ok.Width / 2, ok.Top + ok.Height / 2)));
                Assert.True(form.ClientRectangle.Contains(form.RectangleToClient(ok.RectangleToScreen(ok.ClientRectangle))));
            }));
            XmlElement written = (XmlElement)gateways.SelectSingleNode("Gateways/GwDev[@Name='DX1']/GwPoints/GwPoint[@Name='AI2']/GwAtts/GwAtt[@Name='AI2_AI']");
            Assert.Equal(new[] { "1", "1" }, new[] { written.GetAttribute("Selected"), written.GetAttribute("GwObjID") });
        }

        /// <summary>The host's gateway verb on the sample, its windows answered by the user given; the gateway XML written.</summary>
        static XmlDocument GatewayVerb(string sample, Timer user)
        {
            string output = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
            Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "gateway", System.IO.Path.Combine(Host.DataPath, "Samples", sample), output + ".apd", output + ".xml" }));
            user.Dispose();
            Host.ThrowIfFailed();
            XmlDocument gateways = new XmlDocument();
            gateways.Load(output + ".xml");
            System.IO.File.Delete(output + ".apd");
            System.IO.File.Delete(output + ".xml");
            return gateways;
        }

        /// <summary>
        /// The user of the gateway windows the verb opens one after the other: on each, once its rows are shown, the
        /// next of these actions, then OK clicked. What fails cancels the window and is thrown by Host.ThrowIfFailed.
        /// </summary>
        static Timer PressOk(params Action<frmGatewayPlugin>[] actions)
        {
            Host.Failure = null;
            int shown = 0;
            frmGatewayPlugin last = null;
            Timer timer = new Timer();
            timer.Interval = 100;
            timer.Tick += delegate
            {
                frmGatewayPlugin form = Application.OpenForms.OfType<frmGatewayPlugin>().FirstOrDefault(f => f != last && f.Visible && Host.Find<JALBERIOGrid>(f, "jalberioGridDev").Rows.Count > 0);
                if (form == null)
                    return;
                last = form;
                try
                {
                    if (shown < actions.Length)
                        actions[shown++](form);
                    Button ok = Host.Find<Button>(form, "btOk");
                    Click(ok, ok.ClientRectangle);
                }
                catch (Exception e)
                {
                    Host.Failure = e;
                    form.DialogResult = DialogResult.Cancel;
                }
            };
            timer.Start();
            return timer;
        }

        /// <summary>A left click in the middle of this place of the control, by its mouse messages as X11 delivers them.</summary>
        static void Click(Control control, Rectangle place)
        {
            Type msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
            System.Reflection.MethodInfo post = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage",
                System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static, null, new[] { typeof(IntPtr), msg, typeof(IntPtr), typeof(IntPtr) }, null);
            IntPtr at = (IntPtr)(((place.Y + place.Height / 2) << 16) | (place.X + place.Width / 2));
            post.Invoke(null, new object[] { control.Handle, Enum.ToObject(msg, 0x201), (IntPtr)1, at });
            post.Invoke(null, new object[] { control.Handle, Enum.ToObject(msg, 0x202), IntPtr.Zero, at });
        }

        /// <summary>Lets the window take the input posted until done is true (20 seconds at most).</summary>
        static void Until(Func<bool> done)
        {
            DateTime end = DateTime.Now.AddSeconds(20);
            while (!done())
            {
                if (DateTime.Now > end)
                    throw new TimeoutException();
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
        }

        static string Attribute(string xml, string path, string name)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            return ((XmlElement)doc.DocumentElement.SelectSingleNode(path)).GetAttribute(name);
        }
    }
}
