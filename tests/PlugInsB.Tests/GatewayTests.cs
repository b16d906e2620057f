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

            string output = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
            Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "gateway", System.IO.Path.Combine(Host.DataPath, "Samples", "AHUSampleGateway.apd"), output + ".apd", output + ".xml" }));
            XmlDocument gateways = new XmlDocument();
            gateways.Load(output + ".xml");
            System.IO.File.Delete(output + ".apd");
            System.IO.File.Delete(output + ".xml");
            frmGatewayPlugin form = new frmGatewayPlugin(gateways.SelectSingleNode("Gateways/Gateway[GwDev/@Name='VAV1']").OuterXml, "N2Open", "", "GwVAV1", Host.DataPath, "SI", "FX15", "V2_0");
            form.Show();
            Application.DoEvents();
            DataGridViewColumn command = Host.Find<JALBERIOGrid>(form, "jalberioGridDev").InnerGrid.Columns[5];
            Assert.Equal(new object[] { "Write Cmd", false }, new object[] { command.HeaderText, command.Visible });
            form.Dispose();
        }

        static string Attribute(string xml, string path, string name)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            return ((XmlElement)doc.DocumentElement.SelectSingleNode(path)).GetAttribute(name);
        }
    }
}
