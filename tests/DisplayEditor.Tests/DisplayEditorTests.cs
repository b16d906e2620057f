using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.FX.Interop.Displays;
using Xunit;

namespace DisplayEditor.Tests
{
    public class DisplayEditorTests
    {
        private const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;

        private static object Field(object owner, string name)
        {
            return owner.GetType().GetField(name, Any).GetValue(owner);
        }

        private static void Call(object owner, string name, params object[] args)
        {
            owner.GetType().GetMethod(name, Any).Invoke(owner, args);
        }

        private static Form OpenForm(string typeName)
        {
            return Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == typeName);
        }

        /// <summary>
        /// As the user does in the editor: selects the sample page, clicks on the free row 1 of the page designer, adds a
        /// text there (the text point dialog, answered with its OK) and closes the editor with OK.
        /// </summary>
        private class User
        {
            public int Step;
            public Exception Failure;

            public void Tick(object sender, EventArgs e)
            {
                try
                {
                    Form report = OpenForm("ExceptionDialogForm") ?? OpenForm("MessageBoxForm");
                    if (report != null)
                        throw new InvalidOperationException("The editor reported: " + string.Join(" | ",
                            report.GetType().GetFields(Any).Select(f => f.GetValue(report)).Where(v => v is Exception || v is string)));
                    Form text = OpenForm("TextPointEditor");
                    if (Step == 1 && text != null)
                    {
                        Step = 2;
                        ((TextBox)Field(text, "txtPointText")).Text = "Fan on";
                        ((Button)Field(text, "btnOk")).PerformClick();
                        return;
                    }
                    Form main = OpenForm("MainForm");
                    if (Step == 0 && main != null && main.Visible)
                    {
                        Step = 1;
                        TreeView tree = (TreeView)Field(Field(main, "folderExplorer"), "tvMain");
                        tree.SelectedNode = tree.Nodes[0].Nodes[0].Nodes[0];
                        Control designer = (Control)Field(main, "pageEditor").GetType().GetProperty("Designer").GetValue(Field(main, "pageEditor"));
                        Control surface = (Control)Field(designer, "mPageDesigner");
                        System.Drawing.Size cells = (System.Drawing.Size)surface.GetType().GetProperty("ViewSize").GetValue(surface);
                        int y = (int)((1.5 * surface.ClientSize.Height) / cells.Height);
                        Call(surface, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 2, y, 0));
                        // The menu's dialog is modal: it is opened after this tick, and answered by the next one.
                        main.BeginInvoke(new Action(() => { try { Call(designer, "mnuAddText_Click", designer, EventArgs.Empty); } catch (Exception ex) { Failure = ex.InnerException ?? ex; } }));
                    }
                    else if (Step == 2 && text == null && main != null)
                    {
                        Step = 3;
                        Call(main, "btnOk_Click", main, EventArgs.Empty);
                    }
                }
                catch (Exception ex)
                {
                    Failure = ex is TargetInvocationException ? ex.InnerException : ex;
                    foreach (Form form in Application.OpenForms.Cast<Form>().Reverse().ToArray())
                    {
                        if (form.GetType().Name == "MainForm")
                            Call(form, "btnCancel_Click", form, EventArgs.Empty);
                        else
                            form.Close();
                    }
                }
            }
        }

        [Fact]
        public void TheEditorAddsATextToThePageAndTheDisplayComesBackAndCompiles()
        {
            string data = Path.Combine(Path.GetDirectoryName(typeof(DisplayEditorTests).Assembly.Location), "Data");
            DBConnections.CreateInstance(data);
            string apd = File.ReadAllText(Path.Combine(data, "Samples", "DisplaySample.apd"));
            XmlDocument app = new XmlDocument();
            app.LoadXml(apd);

            DisplaysInterop displays = new DisplaysInterop();
            displays.Initialize(data);
            User user = new User();
            string xml = null;
            // The editor runs on an STA thread, as in FX Builder.
            Thread host = new Thread(() =>
            {
                using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 300 })
                {
                    timer.Tick += user.Tick;
                    timer.Start();
                    xml = displays.Load(app.SelectSingleNode("/*/Displays/Display").OuterXml, apd);
                }
            });
            host.SetApartmentState(ApartmentState.STA);
            host.IsBackground = true;
            host.Start();
            Assert.True(host.Join(120000), "The editor did not close.");
            {
                Assert.Null(user.Failure);
                Assert.Equal(3, user.Step);
                XmlDocument display = new XmlDocument();
                display.LoadXml(xml);
                XmlNodeList points = display.SelectNodes("/Display/Folders/Folder/Pages/Page[@Name='Supply']/Points/Point");
                Assert.Equal(4, points.Count);
                Assert.Contains("Fan on", xml);

                string hex = displays.Compile(xml, apd, "<Points/>", "GUID", true);
                Assert.Matches(new Regex("^([0-9A-F]{2})+$"), hex);
                // The string table of the compiled display holds the new text ("Fan on" in hex).
                Assert.Contains("46616E206F6E00", displays.GetCompileLog(0));
            }
        }
    }
}
