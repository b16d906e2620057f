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
using JALBERIO.FX.Interop.BACnet;
using PlugIns.Tests;
using Xunit;

namespace PlugInsB.Tests
{
    public class BACnetTests
    {
        /// <summary>
        /// The sample application as FX Builder hands it to the BACnet plug-in: the whole .apd.
        /// </summary>
        static string Application()
        {
            return File.ReadAllText(Path.Combine(Host.DataPath, "Samples", "AHUSample.apd"));
        }

        static BACnetInterop Plugin()
        {
            BACnetInterop bacnet = new BACnetInterop();
            bacnet.Initialize("AHU Sample", "FX15", "V2_0", "SI", Host.DataPath);
            return bacnet;
        }

        /// <summary>
        /// In the BACnet window the user adds an Analog Value, links its Present Value to nvoSupplyTemp and closes with
        /// OK: the profile that comes back is synchronized, documented (the Word stand-in's file) and compiled.
        /// </summary>
        [Fact]
        public void AnalogValueLinkedInTheWindowIsSynchronizedDocumentedAndCompiled()
        {
            string app = Application();
            string profile = "";
            Host.WhenShown<Form>(form =>
            {
                // Right click on the Analog Value template, Add.
                JALBERIOGrid objects = Host.Find<JALBERIOGrid>(form, "grdBACnetProfile");
                JALBERIOGridRow template = objects.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IBACnetObjTemplate && ((IBACnetObjTemplate)r.BoundItem).Type == eBACnetObjectTypes.AV);
                template.Cells[0].ContextMenuStrip.Items.Cast<ToolStripItem>().First(i => i.Name == "Add").PerformClick();
                // Its Present Value: the selection button, then nvoSupplyTemp in the points window, OK.
                JALBERIOGrid properties = Host.Find<JALBERIOGrid>(form, "grdBACnetProperties");
                JALBERIOGridRow presentValue = properties.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is FXBACnetProperty && ((FXBACnetProperty)r.BoundItem).BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.PresentValue);
                DataGridViewCell button = presentValue.Cells.Cast<DataGridViewCell>().First(c => c is JALBERIOSelectionCell);
                WhenShown("FXPointFrm", points =>
                {
                    JALBERIOGrid grid = Host.Find<JALBERIOGrid>(points, "grdFXPoint");
                    JALBERIOGridRow point = grid.Rows.Cast<JALBERIOGridRow>().First(r => r.BoundItem is IFXBACnetItem && ((IFXBACnetItem)r.BoundItem).Name == "nvoSupplyTemp");
                    grid.InnerGrid.CurrentCell = point.Cells[0];
                    Host.Find<Button>(points, "btnOK").PerformClick();
                });
                typeof(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(properties.InnerGrid, new object[] {
                    new DataGridViewCellMouseEventArgs(button.ColumnIndex, presentValue.Index, button.Size.Width - 2, 5, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)) });
                Host.ThrowIfFailed();

                Host.Find<Button>(form, "btnOk").PerformClick();
            });
            Plugin().LaunchPlugIn(app, ref profile);
            Host.ThrowIfFailed();

            // The Analog Value linked to nvoSupplyTemp comes back, and stays linked once synchronized.
            const string linked = "BACnetProfile/Objs/Obj[@Id='2']/Props/Prop[@Id='85']/@FXItmKey";
            Assert.Equal(@"PGeneric_Profile\NVS\NV2", Select(profile, linked));
            Plugin().SynchronizeProfile(app, ref profile);
            Assert.Equal(@"PGeneric_Profile\NVS\NV2", Select(profile, linked));

            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".doc");
            Plugin().GenerateDocumentation(app, profile, file);
            Assert.Contains("nvoSupplyTemp", File.ReadAllText(file));
            File.Delete(file);

            XmlDocument sample = new XmlDocument();
            sample.LoadXml(app);
            string code = profile, log = "";
            Plugin().CompileProfile(Points(sample), app, ref code, ref log);
            // The object's name in the string area (UTF-16).
            Assert.Matches("^[0-9A-F]+$", code);
            Assert.Contains("006E0076006F0053007500700070006C007900540065006D0070", code);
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

        /// <summary>
        /// The application points with their references in the controller (60/20 and the export index) and type.
        /// </summary>
        static string Points(XmlDocument app)
        {
            XmlDocument doc = new XmlDocument();
            XmlElement points = (XmlElement)doc.AppendChild(doc.CreateElement("ApplicationPoints"));
            foreach (XmlElement apPoint in app.SelectNodes("/*/ApplicationProfile/ApPoint"))
            {
                XmlElement info = (XmlElement)apPoint.SelectSingleNode("ExtendedInfo");
                int index = info != null && info.HasAttribute("ExportIndex") ? int.Parse(info.GetAttribute("ExportIndex")) : 0;
                XmlElement point = (XmlElement)points.AppendChild(doc.CreateElement("Point"));
                point.SetAttribute("Key", apPoint.GetAttribute("Key"));
                point.SetAttribute("Reference", (apPoint.GetAttribute("Permanent") == "1" ? "60" : "20") + index.ToString("X2"));
                point.SetAttribute("Type", apPoint.GetAttribute("Type"));
            }
            return doc.OuterXml;
        }
    }
}
