using System;
using System.Collections.Generic;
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

        private static object Call(object owner, string name, params object[] args)
        {
            return owner.GetType().GetMethod(name, Any).Invoke(owner, args);
        }

        private static void Click(Form form, string handler)
        {
            Call(form, handler, form, EventArgs.Empty);
        }

        /// <summary>
        /// The user of the editor: each step waits until its window is shown (the main window: with no dialog over it),
        /// then acts on it (posted, so that a dialog the action opens is answered by a later step). A failure, a report of
        /// the editor or a window not shown within 20 s closes every window.
        /// </summary>
        private class User
        {
            private readonly Queue<KeyValuePair<string, Action<Form>>> m_steps = new Queue<KeyValuePair<string, Action<Form>>>();
            private DateTime m_shown;
            private DateTime m_last = DateTime.Now;
            public Exception Failure;
            public readonly List<string> Messages = new List<string>();

            public User Then(string window, Action<Form> action)
            {
                m_steps.Enqueue(new KeyValuePair<string, Action<Form>>(window, action));
                return this;
            }

            public User ThenFile(string path)
            {
                return Then("DialogForm", f =>
                {
                    Controls(f).OfType<ComboBox>().Last(c => c.GetType() == typeof(ComboBox)).Text = path;
                    Controls(f).OfType<Button>().First(b => b.Text == "Open" || b.Text == "Save").PerformClick();
                });
            }

            public User ThenMessage(string answer = "OK")
            {
                return Then("MessageBoxForm", f =>
                {
                    Messages.Add((string)Field(f, "msgbox_text"));
                    Controls(f).OfType<Button>().First(b => b.Text.Replace("&", "") == answer).PerformClick();
                });
            }

            public bool Done
            {
                get { return m_steps.Count == 0; }
            }

            public void Tick(object sender, EventArgs e)
            {
                try
                {
                    Form[] shown = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray();
                    string next = m_steps.Count > 0 ? m_steps.Peek().Key : null;
                    Form report = shown.FirstOrDefault(f => f.GetType().Name == "ExceptionDialogForm" || (f.GetType().Name == "MessageBoxForm" && next != "MessageBoxForm"));
                    if (Failure != null)
                        Fail(Failure);
                    else if (report != null)
                        throw new InvalidOperationException("The editor reported: " + string.Join(" | ",
                            report.GetType().GetFields(Any).Select(f => f.GetValue(report)).Where(v => v is Exception || v is string)));
                    // The main window's steps wait until its dialogs are closed.
                    Form top = shown.FirstOrDefault(f => f.GetType().Name == next && (next != "MainForm" || shown.Length == 1));
                    if (next != null && (DateTime.Now - m_last).TotalSeconds > 20)
                        throw new System.TimeoutException(next + " was not shown alone (" + string.Join(", ", shown.Select(f => f.GetType().Name)) + ")");
                    if (top == null || !Ready(top)) return;
                    m_last = DateTime.Now;
                    Action<Form> action = m_steps.Dequeue().Value;
                    top.BeginInvoke(new Action(() =>
                    {
                        try { action(top); }
                        catch (Exception ex) { Fail(ex); }
                    }));
                }
                catch (Exception ex)
                {
                    Fail(ex);
                }
            }

            /// <summary>
            /// Mono's file dialog lists the folder on a worker thread that calls back into the dialog: it is answered
            /// once that worker has finished.
            /// </summary>
            private bool Ready(Form form)
            {
                if (form.GetType().Name != "DialogForm") return true;
                if (m_shown == DateTime.MinValue) m_shown = DateTime.Now;
                object view = typeof(FileDialog).GetField("mwfFileView", Any).GetValue(Field(form, "owner"));
                Thread worker = (Thread)Field(Field(view, "vfs"), "worker");
                if ((DateTime.Now - m_shown).TotalMilliseconds < 300 || (worker != null && worker.IsAlive)) return false;
                m_shown = DateTime.MinValue;
                return true;
            }

            private void Fail(Exception ex)
            {
                Failure = Failure ?? (ex is TargetInvocationException ? ex.InnerException : ex);
                m_steps.Clear();
                foreach (Form form in Application.OpenForms.Cast<Form>().Reverse().ToArray())
                {
                    if (form.GetType().Name == "MainForm")
                        Click(form, "btnCancel_Click");
                    else
                        form.DialogResult = DialogResult.Cancel;
                }
            }
        }

        private static IEnumerable<Control> Controls(Control parent)
        {
            foreach (Control child in parent.Controls)
            {
                yield return child;
                foreach (Control grandChild in Controls(child))
                    yield return grandChild;
            }
        }

        private readonly string m_data = Path.Combine(Path.GetDirectoryName(typeof(DisplayEditorTests).Assembly.Location), "Data");
        private readonly string m_apd;
        private readonly DisplaysInterop m_displays = new DisplaysInterop();

        public DisplayEditorTests()
        {
            DBConnections.CreateInstance(m_data);
            // Mono's file dialog opens on the desktop folder and reports it when it is missing (a machine without a desktop).
            Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop));
            m_apd = File.ReadAllText(Path.Combine(m_data, "Samples", "DisplaySample.apd"));
            m_displays.Initialize(m_data);
        }

        private string SampleDisplay()
        {
            XmlDocument app = new XmlDocument();
            app.LoadXml(m_apd);
            return app.SelectSingleNode("/*/Displays/Display").OuterXml;
        }

        /// <summary>
        /// Opens the editor on the sample display through 065 Load, as FX Builder does (on an STA thread), lets the user
        /// do his steps and press OK, and gives back the display that Load returns.
        /// </summary>
        private XmlDocument Edit(User user)
        {
            user.Then("MainForm", f => Click(f, "btnOk_Click"));
            string xml = null;
            Drive(user, () => xml = m_displays.Load(SampleDisplay(), m_apd));
            XmlDocument display = new XmlDocument();
            display.LoadXml(xml);
            return display;
        }

        /// <summary>
        /// Runs the host's part (on an STA thread, as FX Builder) while the user does his steps.
        /// </summary>
        private static void Drive(User user, Action host)
        {
            Thread thread = new Thread(() =>
            {
                using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 })
                {
                    timer.Tick += user.Tick;
                    timer.Start();
                    host();
                }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.IsBackground = true;
            thread.Start();
            Assert.True(thread.Join(120000), "The editor did not close.");
            Assert.Null(user.Failure);
            Assert.True(user.Done, "The editor closed before the user was done.");
        }

        /// <summary>
        /// The host's displays verb on an application without a display: the editor of the new display gets a folder
        /// (with its page), on the page a text and the Contrast system point, its Min and Max typed; OK, then OK in the
        /// editor that Load opens: the display XML (the point's Min and Max as typed), its hex and the compile log are written.
        /// </summary>
        [Fact]
        public void ADisplayCreatedWithATextAndASystemPointIsWrittenAndCompiled()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
            User user = new User().Then("MainForm", main =>
            {
                // Right click on the layout: Add Folder; the new folder comes with a page.
                object explorer = Field(main, "folderExplorer");
                TreeView tree = (TreeView)Field(explorer, "tvMain");
                tree.SelectedNode = tree.Nodes[0];
                Call(explorer, "InitializeContextMenu", tree.SelectedNode);
                ToolStripMenuItem add = (ToolStripMenuItem)Field(explorer, "mnuAdd");
                Assert.Equal("Add Folder", add.Text.Replace("&", ""));
                Call(explorer, "MenuCommandClick", add, EventArgs.Empty);
                tree.SelectedNode = tree.Nodes[0].Nodes[0].Nodes[0];
                // A right click on row 1 of the page designer, Text.
                RightClick(main, 0);
                ((ToolStripMenuItem)Field(Designer(main), "mnuAddText")).PerformClick();
            }).Then("TextPointEditor", text =>
            {
                ((TextBox)Field(text, "txtPointText")).Text = "Fan on";
                ((Button)Field(text, "btnOk")).PerformClick();
            }).Then("MainForm", main =>
            {
                // A right click on row 2, System Point, Contrast.
                RightClick(main, 1);
                ToolStripMenuItem system = (ToolStripMenuItem)Field(Designer(main), "mnuAddSystemPoint");
                system.DropDownItems.OfType<ToolStripMenuItem>().First(i => i.Text == "Contrast").PerformClick();
            }).Then("SystemPointEditor", point =>
            {
                // Min: a double click on its number, 2 typed, Tab; Max: a double click, 8 typed; a click on OK.
                TextBox min = Controls((Control)Field(point, "txtMin")).OfType<TextBox>().Single();
                TextBox max = Controls((Control)Field(point, "txtMax")).OfType<TextBox>().Single();
                Type(min, '2');
                Message tab = Message.Create(min.Handle, 0x100, (IntPtr)Keys.Tab, IntPtr.Zero);
                min.PreProcessControlMessage(ref tab);
                Assert.True(max.Focused);
                Type(max, '8');
                Button ok = Controls(point).OfType<Button>().First(b => b.Text.Replace("&", "") == "OK");
                Send(ok, 0x201, 1);
                Send(ok, 0x202, 0);
            })
                .Then("MainForm", f => Click(f, "btnOk_Click"))
                .Then("MainForm", f => Click(f, "btnOk_Click"));
            string xml = Path.Combine(folder, "display.xml"), hex = Path.Combine(folder, "display.hex");
            Drive(user, () => Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "displays", Path.Combine(m_data, "Samples", "AHUSample.apd"), xml, hex })));

            XmlDocument display = new XmlDocument();
            display.Load(xml);
            // The text point (type 7) and the Contrast system point (type 0, system item 1) on the new folder's page.
            Assert.Equal(new[] { "7", "0" }, display.SelectNodes("/Display/Folders/Folder[@Name='Folder_1']/Pages/Page/Points/Point/@TypeId").Cast<XmlNode>().Select(n => n.Value));
            XmlElement contrast = (XmlElement)display.SelectSingleNode("//Point[@TypeId='0']/DataPoint");
            Assert.Equal(new[] { "1", "2", "8" }, new[] { "SystemId", "Min", "Max" }.Select(contrast.GetAttribute));
            Assert.Matches(new Regex("^([0-9A-F]{2})+$"), File.ReadAllText(hex));
            // The system area holds the Contrast point, the string table "Contrast" and "Fan on".
            string log = File.ReadAllText(Path.ChangeExtension(hex, ".log"));
            Assert.Matches(new Regex("SystemArea \\([1-9][0-9]*\\)"), log);
            Assert.Contains("436F6E747261737400", log);
            Assert.Contains("46616E206F6E00", log);
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// A window message as the window system hands it to the control (a mouse message at 4, 5 of it).
        /// </summary>
        private static void Send(Control control, int message, int wParam)
        {
            Message m = Message.Create(control.Handle, message, (IntPtr)wParam, (IntPtr)(5 << 16 | 4));
            typeof(Control).GetMethod("WndProc", Any).Invoke(control, new object[] { m });
        }

        /// <summary>
        /// A double click on the box's number (it is selected), then the digit typed over it.
        /// </summary>
        private static void Type(TextBox box, char digit)
        {
            foreach (int message in new[] { 0x201, 0x202, 0x201, 0x202 })
                Send(box, message, message == 0x201 ? 1 : 0);
            Send(box, 0x102, digit);
        }

        private static Control Designer(Form main)
        {
            return (Control)Field(main, "pageEditor").GetType().GetProperty("Designer").GetValue(Field(main, "pageEditor"));
        }

        /// <summary>
        /// A right click on the given row of the page designer's surface.
        /// </summary>
        private static void RightClick(Form main, int row)
        {
            Control surface = (Control)Field(Designer(main), "mPageDesigner");
            System.Drawing.Size cells = (System.Drawing.Size)surface.GetType().GetProperty("ViewSize").GetValue(surface);
            MouseEventArgs e = new MouseEventArgs(MouseButtons.Right, 1, 2, (int)(((row + 0.5) * surface.ClientSize.Height) / cells.Height), 0);
            Call(surface, "OnMouseDown", e);
            Call(surface, "OnMouseUp", e);
        }

        [Fact]
        public void APageAndAPointAddedComeBackSerializedEqualAndCompileToHexWithTheLog()
        {
            XmlDocument display = Edit(new User().Then("MainForm", main =>
            {
                // Right click on the folder: Add Page.
                object explorer = Field(main, "folderExplorer");
                TreeView tree = (TreeView)Field(explorer, "tvMain");
                tree.SelectedNode = tree.Nodes[0].Nodes[0];
                Call(explorer, "InitializeContextMenu", tree.SelectedNode);
                ToolStripMenuItem add = (ToolStripMenuItem)Field(explorer, "mnuAdd");
                Assert.Equal("Add Page", add.Text);
                Call(explorer, "MenuCommandClick", add, EventArgs.Empty);

                // On the page Supply: a click on the free row 1 of the page designer, then Add text (its dialog is modal).
                tree.SelectedNode = tree.Nodes[0].Nodes[0].Nodes[0];
                Control designer = (Control)Field(main, "pageEditor").GetType().GetProperty("Designer").GetValue(Field(main, "pageEditor"));
                Control surface = (Control)Field(designer, "mPageDesigner");
                System.Drawing.Size cells = (System.Drawing.Size)surface.GetType().GetProperty("ViewSize").GetValue(surface);
                Call(surface, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 2, (int)((1.5 * surface.ClientSize.Height) / cells.Height), 0));
                Call(designer, "mnuAddText_Click", designer, EventArgs.Empty);
            }).Then("TextPointEditor", text =>
            {
                ((TextBox)Field(text, "txtPointText")).Text = "Fan on";
                ((Button)Field(text, "btnOk")).PerformClick();
            }));

            Assert.Equal(2, display.SelectNodes("/Display/Folders/Folder[@Name='AHU']/Pages/Page").Count);
            Assert.Equal(4, display.SelectNodes("/Display/Folders/Folder/Pages/Page[@Name='Supply']/Points/Point").Count);
            string xml = display.OuterXml;
            Assert.Contains("Fan on", xml);
            // Saved as FX Builder saves it: built again from the stream and serialized, equal.
            Assert.Equal(xml, m_displays.Save(xml, m_apd));

            string hex = m_displays.Compile(xml, m_apd, "<Points/>", "GUID", true);
            Assert.Matches(new Regex("^([0-9A-F]{2})+$"), hex);
            // The string table of the compiled display holds the new text ("Fan on" in hex).
            Assert.Contains("46616E206F6E00", m_displays.GetCompileLog(0));
        }

        [Fact]
        public void ATemplateSavedAndLoadedGivesTheDisplayBack()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            XmlDocument display = Edit(new User()
                .Then("MainForm", main => Click(main, "btnSaveTemplate_Click"))
                .ThenFile(Path.Combine(folder, "AHU.display"))
                .Then("MainForm", main =>
                {
                    // The page is removed, then the template brings it back.
                    object explorer = Field(main, "folderExplorer");
                    TreeView tree = (TreeView)Field(explorer, "tvMain");
                    tree.SelectedNode = tree.Nodes[0].Nodes[0].Nodes[0];
                    Call(explorer, "MenuCommandClick", Field(explorer, "mnuRemove"), EventArgs.Empty);
                    Click(main, "btnLoadTemplate_Click");
                })
                .ThenMessage("Yes")
                .Then("OpenTemplateDialogForm", dialog => PickTemplate(dialog, folder, "AHU")));

            XmlDocument template = new XmlDocument();
            template.Load(Path.Combine(folder, "AHU.display"));
            Assert.Equal("AHU", ((XmlElement)template.SelectSingleNode("/Display/Template")).GetAttribute("Name"));
            // The layout comes back: folder, page, points on their items and places, the button to the page, the LED on it.
            XmlDocument sample = new XmlDocument();
            sample.LoadXml(SampleDisplay());
            Func<XmlDocument, string[]> layout = d => d.SelectNodes("//Folder/@Name | //Page/@Name | //Point/*/@Location | //DataPoint/@AppItemKey | //Task/@TargetId[. != ''] | //Condition/@SourceId")
                .Cast<XmlNode>().Select(n => n.Value).ToArray();
            Assert.Equal(layout(sample), layout(display));
            Directory.Delete(folder, true);
        }

        /// <summary>What Browse does once the folder is chosen; then the user's template is picked.</summary>
        private static void PickTemplate(Form dialog, string folder, string name)
        {
            Call(dialog, "pLoadFolder", folder);
            TabControl tabs = (TabControl)Field(dialog, "tabTemplates");
            tabs.SelectedTab = (TabPage)Field(dialog, "tabUser");
            ((ListView)Field(dialog, "lvUser")).Items.Cast<ListViewItem>().Single(i => i.Text == name).Selected = true;
            ((Button)Field(dialog, "btnOK")).PerformClick();
        }

        [Fact]
        public void ATemplateLoadedWithAnotherLanguageShowsItInTheLanguages()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
            string file = Path.Combine(folder, "AHU.display");
            string[] shown = null;
            Edit(new User()
                .Then("MainForm", main => Click(main, "btnSaveTemplate_Click"))
                .ThenFile(file)
                .Then("MainForm", main =>
                {
                    // The template as one saved from the display translated into Italian.
                    XmlDocument template = new XmlDocument();
                    template.Load(file);
                    XmlElement english = (XmlElement)template.SelectSingleNode("//Languages/Language[@Id='en']");
                    XmlElement italian = (XmlElement)english.ParentNode.AppendChild(english.CloneNode(true));
                    italian.SetAttribute("Id", "it");
                    italian.SetAttribute("Description", "Italiano");
                    template.Save(file);
                    // Load template, with no page shown yet: the sample has no Menu folder, so no home page.
                    Click(main, "btnLoadTemplate_Click");
                })
                .Then("OpenTemplateDialogForm", dialog => PickTemplate(dialog, folder, "AHU"))
                .Then("MainForm", main => shown = ((ListView)Field(Field(main, "languagesEditor"), "lvLanguages")).Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text).ToArray()));

            Assert.Equal(new[] { "English", "Italiano" }, shown);
            Directory.Delete(folder, true);
        }

        [Fact]
        public void LanguagesExportedAndImportedAddATranslation()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            User user = new User()
                .Then("MainForm", main => Click(main, "btnExportLanguages_Click"))
                .ThenFile(file)
                .ThenMessage()
                .Then("MainForm", main =>
                {
                    // The translator's part: the first free column becomes Italian, with one text translated.
                    XmlDocument report = new XmlDocument();
                    report.Load(file);
                    XmlNamespaceManager ns = new XmlNamespaceManager(report.NameTable);
                    ns.AddNamespace("ss", "urn:schemas-microsoft-com:office:spreadsheet");
                    XmlNodeList rows = report.SelectNodes("//ss:Table/ss:Row", ns);
                    rows[6].SelectNodes("ss:Cell", ns)[6].InnerText = "Italiano";
                    rows[8].SelectNodes("ss:Cell", ns)[6].InnerText = "y";
                    rows.Cast<XmlNode>().Single(r => r.SelectNodes("ss:Cell", ns).Count > 6 && r.SelectNodes("ss:Cell", ns)[5].InnerText == "Supply air").SelectNodes("ss:Cell", ns)[6].InnerText = "Aria mandata";
                    report.Save(file);
                    Click(main, "btnImportLanguages_Click");
                })
                .ThenFile(file)
                .ThenMessage();
            XmlDocument display = Edit(user);

            Assert.Equal(new[] { "Languages Report correctly exported", "Languages Report correctly imported" }, user.Messages);
            XmlElement italian = (XmlElement)display.SelectSingleNode("/Display/Languages/Language[@Description='Italiano']");
            Assert.NotNull(italian);
            XmlElement english = (XmlElement)display.SelectSingleNode("/Display/Languages/Language[@Description='English']");
            string id = ((XmlElement)english.SelectSingleNode("UserTexts/UserText[@Text='Supply air']")).GetAttribute("Id");
            Assert.Equal("Aria mandata", ((XmlElement)italian.SelectSingleNode("UserTexts/UserText[@Id='" + id + "']")).GetAttribute("Text"));
            File.Delete(file);
        }

        [Fact]
        public void AnEventsDisplayedNameTypedIntoItsCellComesBack()
        {
            XmlDocument display = Edit(new User().Then("MainForm", main =>
            {
                // A click into the first event's Displayed Name, the name typed, the edit ended.
                object events = Field(Field(main, "eventsEditor"), "eventsInfoEditor");
                DataGridView grid = (DataGridView)Field(events, "dgvMain");
                grid.CurrentCell = grid.Rows[0].Cells[((DataGridViewColumn)Field(events, "colEventName")).Index];
                grid.BeginEdit(true);
                grid.EditingControl.Text = "HeatMode";
                grid.EndEdit();
            }));

            string id = ((XmlElement)display.SelectSingleNode("/Display/Events/Event[@EventKey='PGeneric_Profile\\CPS\\CP2']")).GetAttribute("TextId");
            Assert.NotNull(display.SelectSingleNode("/Display/Languages/Language[@Description='English']/UserTexts/UserText[@Id='" + id + "' and @Text='HeatMode']"));
        }
    }
}
