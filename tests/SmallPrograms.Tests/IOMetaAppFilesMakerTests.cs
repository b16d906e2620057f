/*
 * Drives the main form of the IOM files maker as a user would and checks the status label and the
 * XML files it writes. The two meta application paths are put straight into the form's private
 * fields. The create button's folder dialog is answered by a timer that finds the dialog and
 * presses OK. xUnit builds a new instance for each test, so each test gets its own shown form and
 * temporary folders, and Dispose removes them.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using IOMetaAppFilesMaker;
using Xunit;

namespace SmallPrograms.Tests
{
    public class IOMetaAppFilesMakerTests : IDisposable
    {
        /// <summary>
        /// Unique per instance; the output folder lies inside it and starts empty.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "IomFiles_" + Guid.NewGuid().ToString("N"));
        readonly string samples = Path.Combine(Path.GetDirectoryName(typeof(IOMetaAppFilesMakerTests).Assembly.Location), "Data", "Samples", "IOM");
        readonly string output;
        /// <summary>
        /// Shown in the constructor so its controls and dialogs are live when buttons are clicked.
        /// </summary>
        readonly frmMain form = new frmMain();

        public IOMetaAppFilesMakerTests()
        {
            output = Path.Combine(dir, "out");
            Directory.CreateDirectory(output);
            form.Show();
        }

        public void Dispose()
        {
            form.Dispose();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Yields every descendant in pre-order: a control, then all of its own descendants, then
        /// its next sibling.
        /// </summary>
        static IEnumerable<Control> All(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control child in All(c))
                    yield return child;
            }
        }

        /// <summary>
        /// Answers the folder dialog as the user would (Mono's dialog): picks the folder and presses OK.
        /// </summary>
        static void Answer(string path)
        {
            // Must be armed before the click, because the folder dialog is modal: the click does
            // not return until the dialog closes, while the timer ticks inside the dialog's
            // message loop. Every 50 ticks it looks for the visible dialog and its folder tree,
            // and does nothing until both exist.
            Timer answer = new Timer { Interval = 50 };
            answer.Tick += delegate
            {
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "DialogForm" && f.Visible);
                Control tree = dialog == null ? null : All(dialog).FirstOrDefault(c => c.GetType().Name == "FolderBrowserTreeView");
                if (tree == null)
                    return;
                // Stopped before answering, so a later tick cannot answer the dialog a second
                // time.
                answer.Stop();
                ((FolderBrowserDialog)tree.GetType().GetField("parentDialog", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(tree)).SelectedPath = path;
                All(dialog).OfType<Button>().First(b => b.Text == "OK").PerformClick();
            };
            answer.Start();
        }

        /// <summary>
        /// The two meta applications as the browse buttons' file dialogs leave them (Mono's file dialog
        /// can't be answered reliably from a test), then the create button with its folder dialog.
        /// </summary>
        void Pick(string button, string path)
        {
            // Only the two browse buttons map to fields; any other button name is clicked with the
            // dialog answer armed.
            string field = button == "btnBrowseXM07" ? "_xm07Path" : button == "btnBrowseXM14" ? "_xm14Path" : null;
            if (field != null)
            {
                typeof(frmMain).GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).SetValue(form, path);
                return;
            }
            Answer(path);
            ((Button)form.Controls.Find(button, true)[0]).PerformClick();
        }

        ToolStripItem Status
        {
            // Looked up on each access, so the text and colour are read as they stand after the
            // last click.
            get { return ((StatusStrip)form.Controls.Find("stBar", true)[0]).Items["stLabel"]; }
        }

        [Fact]
        public void CreateFilesWritesTheInterfacesAndTheIomObjectsOfBothModules()
        {
            Pick("btnBrowseXM07", Path.Combine(samples, "XM07MetaApplication.apd"));
            Pick("btnBrowseXM14", Path.Combine(samples, "XM14MetaApplication.apd"));
            Pick("btnCreateFiles", output);

            Assert.Equal("IOM files have been created in: " + output, Status.Text);
            Assert.Equal(Color.Green, Status.ForeColor);
            XmlDocument xm07 = new XmlDocument();
            xm07.Load(Path.Combine(output, "XM07Interface.xml"));
            // Point names appear in the order of the sample XM07 application.
            Assert.Equal(new[] { "nvoUI1", "nvoUI2", "nviDO1", "nciUI1Setup" },
                xm07.SelectNodes("/XMInterface/ApplicationProfile/ApPoint/@Name").Cast<XmlNode>().Select(n => n.Value));
            XmlDocument xm14 = new XmlDocument();
            xm14.Load(Path.Combine(output, "XM14Interface.xml"));
            Assert.Equal(3, xm14.SelectNodes("/XMInterface/ApplicationProfile/ApPoint").Count);

            XmlDocument objects = new XmlDocument();
            objects.Load(Path.Combine(output, "IomObjects.xml"));
            // One object per module, two in all, numbered 1 and 2 in module order.
            Assert.Equal("2", objects.DocumentElement.GetAttribute("ObjectNumber"));
            XmlNode first = objects.SelectSingleNode("/IomObjects/Iom[Name='XM07']");
            XmlNode second = objects.SelectSingleNode("/IomObjects/Iom[Name='XM14']");
            Assert.Equal(new[] { "1", "2" }, new[] { first, second }.Select(n => n.SelectSingleNode("IomObjID").InnerText));
            // Permanent points become attributes with their value; output indexes run on across
            // the modules while the offset restarts in each.
            Assert.Equal(new[] { "0", "8", "3", "1" }, first.SelectSingleNode("Attributes/nciUI1Setup").ChildNodes.Cast<XmlNode>().Select(n => n.InnerText));
            // The child values of the input reference, in document order.
            Assert.Equal(new[] { "2", "95", "0" }, first.SelectSingleNode("InReferences/nviDO1").ChildNodes.Cast<XmlNode>().Select(n => n.InnerText));
            Assert.Equal(new[] { "1", "1" }, new[] { "ObjOffset", "AbsoluteObjectIndex" }.Select(n => first.SelectSingleNode("OutReferences/nvoUI2/" + n).InnerText));
            Assert.Equal(new[] { "0", "2" }, new[] { "ObjOffset", "AbsoluteObjectIndex" }.Select(n => second.SelectSingleNode("OutReferences/nvoDI1/" + n).InnerText));
            // XM14 produces no Attributes element at all.
            Assert.Null(second.SelectSingleNode("Attributes"));
        }

        [Fact]
        public void AWrongOrMissingMetaApplicationIsReportedAndWritesNothing()
        {
            string xm07 = Path.Combine(dir, "XM07.apd");
            File.Copy(Path.Combine(samples, "XM07MetaApplication.apd"), xm07);
            string notAnApplication = Path.Combine(dir, "IOMDevices.apd");
            // A well-formed file whose root is not a meta application; the error names that file.
            File.WriteAllText(notAnApplication, "<Categories />");
            Pick("btnBrowseXM07", xm07);
            Pick("btnBrowseXM14", notAnApplication);
            Pick("btnCreateFiles", output);

            Assert.Equal("Error: IOMDevices.apd is not a meta application", Status.Text);
            Assert.Equal(Color.Red, Status.ForeColor);

            // The first file is gone by the time the user creates the files.
            Pick("btnBrowseXM14", Path.Combine(samples, "XM14MetaApplication.apd"));
            // Deleted after it was picked, so the failure is met only when the files are created;
            // the error names the file, and neither failed attempt leaves any output.
            File.Delete(xm07);
            Pick("btnCreateFiles", output);

            Assert.StartsWith("Error: ", Status.Text);
            Assert.Contains("XM07.apd", Status.Text);
            Assert.Empty(Directory.GetFiles(output));
        }
    }
}
