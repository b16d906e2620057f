/*
 * End-to-end tests for the template selector, the express wizard, template package registration
 * and the hardware I/O step. They reach private fields and handlers by reflection and drive modal
 * windows through Host.WhenShown callbacks, which must be set up before the blocking call that
 * opens the window. Each callback records what it saw into local variables, and the asserts check
 * those after the blocking call returns. The last test swaps the shared ExpressContext device
 * selection and restores it in finally.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;
using JALBERIO.Common.Application;
using JALBERIO.Common.Macro;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FXBuilder.Plugins.Express.UI.Workflow;
using Xunit;

namespace Wizard.Tests
{
    public class TemplateSelectorTests
    {
        /// <summary>
        /// The models file is copied to the test output folder and gives the form its categories
        /// and models.
        /// </summary>
        static readonly string ModelsFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Configurations", "ApplicationModels.xml");

        /// <summary>
        /// "New Template": Ok stays off until name, category and model are given; the result carries what was
        /// entered, an unreadable revision falling back to 1.0.0.
        /// </summary>
        [Fact]
        public void NewTemplateFormReturnsTheEnteredTemplate()
        {
            using (TemplateApplicationForm form = new TemplateApplicationForm(ModelsFile))
            {
                form.Show();
                Control tab = Field<Control>(form, "tabNewTemplate1");
                Button ok = Field<Button>(form, "_btnOk");
                // Ok starts disabled, because nothing has been entered yet.
                Assert.False(ok.Enabled);

                Field<TextBox>(tab, "_txtName").Text = "Office AHU";
                ComboBox category = Field<ComboBox>(tab, "_cbCategory");
                // FindIndex gives -1 when "Ventilation" is not listed, which clears the selection
                // and leaves Ok disabled, so the next assert fails there.
                category.SelectedIndex = category.Items.Cast<object>().ToList().FindIndex(c => c.ToString() == "Ventilation");
                Field<TextBox>(tab, "_txtRevision").Text = "two";
                Assert.True(ok.Enabled);
                // The private handler is invoked directly, with ok as the sender, so the result is
                // built without a modal loop.
                form.GetType().GetMethod("_btnOk_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { ok, EventArgs.Empty });

                ICreateTemplateResult result = (ICreateTemplateResult)form.GetResult();
                Assert.Equal(eResultStatus.Completed, result.Status);
                Assert.Equal(eTabModel.NewTemplate, result.TabModel);
                Assert.Equal("Office AHU", result.Name);
                Assert.Equal("Ventilation", result.Category);
                // The test never sets a model, so the asserted VENT-01 must be the one the form
                // fills in for the chosen category.
                Assert.Equal("VENT-01", result.Model);
                Assert.Equal(new Version(1, 0, 0), result.Revision);
            }
        }

        /// <summary>
        /// Through the host's express verb with "select": FX Builder's express entry opens the application selector
        /// on the templates folder, the user picks the AHU template and Ok; the express wizard opens on it, Next to the
        /// hardware page, a click on its grid (the tab page is entered, its rows refreshed) and on its horizontal scroll
        /// arrow (the grid scrolls, its status icons come into view), Next, Finish: the application is written and its
        /// status and file come back.
        /// </summary>
        [Fact]
        public void SelectorHandsTheChosenTemplateToTheWizard()
        {
            // A fresh temp folder per run keeps listings from earlier runs out of the selector.
            // The cat_ prefix names the category folder that holds the AHU template folder.
            string templates = Path.Combine(Path.GetTempPath(), "SelectorTests_" + Guid.NewGuid().ToString("N"));
            string folder = Path.Combine(templates, "cat_AirHandling", "AHU");
            Directory.CreateDirectory(folder);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUTemplate.apx"), Path.Combine(folder, "AHU.apx"));
            string listed = null, titles = "";
            int scrolled = 0;
            // The selector is matched by its type name "BaseForm" with T as plain Form. Selecting
            // the first item and clicking Ok closes it; listed records the item's text so it can
            // be checked after Main returns.
            Host.WhenShown<Form>(form =>
            {
                ListView list = form.Controls.Find("_lvTemplates", true).OfType<ListView>().Single();
                listed = list.Items[0].Text;
                list.Items[0].Selected = true;
                // Registered before Ok is clicked, so this timer is already polling when the
                // wizard opens inside the same call chain.
                Host.WhenShown<JALBERIO.FXBuilder.Plugins.Express.UI.Workflow.WorkflowForm>(wizard =>
                {
                    Label title = (Label)wizard.Controls.Find("lblTitle", true)[0];
                    // At most five Next clicks, stopping once the last page is reached. The last
                    // title is never added, which is why the expected list ends at Configure
                    // Hardware I/O.
                    for (int step = 0; step < 5 && title.Text != "Generate application"; step++)
                    {
                        titles += title.Text + ";";
                        if (title.Text == "Configure Hardware I/O")
                        {
                            DataGridView grid = ((JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid)wizard.Controls.Find("gridAI", true)[0]).InnerGrid;
                            System.Drawing.Rectangle cell = grid.GetCellDisplayRectangle(0, 0, false);
                            HScrollBar scroll = grid.Controls.OfType<HScrollBar>().Single();
                            // Each target gets a button-down and a button-up message, with wParam
                            // 1 on down and 0 on up. lParam packs y into the high 16 bits and x
                            // into the low 16. For a first cell at X=10, Y=20 the grid gets (25 <<
                            // 16) | 15. The scroll bar is hit at half its height, five pixels from
                            // its right end. WndProc is protected, hence the reflection;
                            // target.Handle also creates the handle if needed.
                            foreach (Control target in new Control[] { grid, scroll })
                                foreach (int message in new[] { 0x201, 0x202 })
                                    typeof(Control).GetMethod("WndProc", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, new object[] { Message.Create(target.Handle, message,
                                        (IntPtr)(message == 0x201 ? 1 : 0), (IntPtr)(target == grid ? ((cell.Y + 5) << 16) | (cell.X + 5) : (scroll.Height / 2 << 16) | (scroll.Width - 5))) });
                            // Lets the messages queued by the clicks run before the offset is
                            // read.
                            Application.DoEvents();
                            scrolled = grid.HorizontalScrollingOffset;
                        }
                        ((Button)wizard.Controls.Find("btnNext", true)[0]).PerformClick();
                    }
                    ((Button)wizard.Controls.Find(title.Text == "Generate application" ? "btnFinish" : "btnCancel", true)[0]).PerformClick();
                });
                ((Button)form.Controls.Find("_btnOk", true)[0]).PerformClick();
            }, "BaseForm");

            // The templates folder is passed twice, as the templates root and as the output folder
            // where the result file and application land.
            Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "express", "select", templates, templates }));

            Assert.Equal("AHU Sample", listed);
            // Four titles, with the fifth page reached but not recorded.
            Assert.Equal("Configure;Interface;Target device;Configure Hardware I/O;", titles);
            Assert.True(scrolled > 0);
            // The result file holds the status, a space and the full path of the written
            // application, which takes the template folder's name, AHU.
            Assert.Equal("0 " + Path.Combine(templates, "AHU.apd"), File.ReadAllText(Path.Combine(templates, "express-result.txt")));
            Assert.True(File.Exists(Path.Combine(templates, "AHU.apd")));
        }

        /// <summary>
        /// To the end: FX Builder runs the express wizard on a template; Next through configure, interface (the
        /// device filters compile the template), target device (FX15, the one approved), hardware I/O and the
        /// application name, then Finish: the application file comes back and opens on FX15 with the template's
        /// points and objects.
        /// </summary>
        [Fact]
        public void TheWizardCreatesTheApplicationFromTheTemplate()
        {
            string output = Path.Combine(Path.GetTempPath(), "WizardTests_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(output);
            JALBERIO.FX.Interop.ExpressPlusLoader.ExpressPlusLoader loader = new JALBERIO.FX.Interop.ExpressPlusLoader.ExpressPlusLoader();
            // The unit system passed here comes back as eMeasureSystem.SI in the loaded
            // application header.
            loader.Initialize(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"), output, "SI");
            string titles = "", device = null;
            Host.WhenShown<JALBERIO.FXBuilder.Plugins.Express.UI.Workflow.WorkflowForm>(wizard =>
            {
                Label title = (Label)wizard.Controls.Find("lblTitle", true)[0];
                // Here Next is clicked on the last page too. Five clicks cover all five pages, and
                // the asserts expect the fifth one to end the wizard.
                for (int step = 0; step < 5 && wizard.Visible; step++)
                {
                    titles += title.Text + ";";
                    // Reads the selected item of the list inside the current step panel, to check
                    // which device the wizard chose.
                    if (title.Text == "Target device")
                        device = wizard.Controls.Find("pnlStep", true)[0].Controls[0].Controls.OfType<ListView>().Single().SelectedItems[0].Text;
                    Host.Click(wizard, "btnNext");
                }
                // If the clicks did not close the wizard, Cancel does, so LaunchAppFromTemplate
                // returns and the asserts report the failure.
                if (wizard.Visible)
                    Host.Click(wizard, "btnCancel");
            });

            JALBERIO.FX.Interop.ExpressPlusLoader.AppFromTemplateResult result =
                loader.LaunchAppFromTemplate(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUTemplate.apx"), "", output, null);

            Assert.Equal("Configure;Interface;Target device;Configure Hardware I/O;Generate application;", titles);
            Assert.Equal("FX15", device);
            Assert.Equal(0, result.Status);
            // The application file is named after the template file, AHUTemplate, and written to
            // the output folder.
            Assert.Equal(Path.Combine(output, "AHUTemplate.apd"), result.ApplicationFile);
            // Reloads the written file, so the checks run on what was saved and not on the
            // wizard's memory.
            IApplication app = new ApdManager().LoadApplication(result.ApplicationFile, new ParseContext(true), null);
            Assert.Equal(new object[] { "AHU Sample", "FX15", eMeasureSystem.SI }, new object[] { app.Header.Name, app.DeviceApplications[0].Device.Name, app.Header.UnitSystem });
            Assert.Equal(6, app.NetworkProfile.NetworkItems.Count);
            Assert.Contains(((IContainerElement)app.DeviceApplications[0]).AppElements, e => e.SwID == "O_AI_ID");
        }

        /// <summary>
        /// Install of a template package as zip tools write it, with an entry for its Skin folder: the template and its
        /// skin are registered.
        /// </summary>
        [Fact]
        public void APackageWithAFolderEntryIsRegistered()
        {
            string templates = Path.Combine(Path.GetTempPath(), "RegisterTests_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(templates);
            string package = Path.Combine(templates, "AHU.dbe");
            byte[] apx = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUTemplate.apx"));
            using (ICSharpCode.SharpZipLib.Zip.ZipOutputStream zip = new ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(package)))
            {
                zip.PutNextEntry(new ICSharpCode.SharpZipLib.Zip.ZipEntry("AHU.apx"));
                zip.Write(apx, 0, apx.Length);
                // A directory-only entry, as zip tools write one, sits next to an empty skin file
                // that lies under it.
                zip.PutNextEntry(new ICSharpCode.SharpZipLib.Zip.ZipEntry("Skin/"));
                zip.PutNextEntry(new ICSharpCode.SharpZipLib.Zip.ZipEntry("Skin/Standard.skc"));
            }

            // The registrar is internal, so it is fetched by full name from the repository's
            // assembly and its static Register is called by reflection.
            Type registrar = typeof(TemplatesRepository).Assembly.GetType("JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility.TemplateRegistrar");
            Assert.True((bool)registrar.GetMethod("Register").Invoke(null, new object[] { package, TemplatesRepository.CreateInstance(templates) }));
            // The package names no category, so the cat_HVAC folder comes from the registrar. The
            // skin is moved from Skin/ to Skins/<skin name>/.
            Assert.True(File.Exists(Path.Combine(templates, "cat_HVAC", "AHU", "AHU.apx")));
            Assert.True(File.Exists(Path.Combine(templates, "cat_HVAC", "AHU", "Skins", "Standard", "Standard.skc")));
            Directory.Delete(templates, true);
        }

        /// <summary>
        /// The hardware I/O summary of an FX15 with an XM07, which has no digital inputs: a digital input on the module
        /// overloads it, and one counted on the controller after it leaves the step invalid.
        /// </summary>
        [Fact]
        public void AModuleOverloadKeepsTheHardwareStepInvalid()
        {
            // Database connections must exist before the factory can create devices and IOM
            // repositories.
            JALBERIO.Common.DBConnections.CreateInstance(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"));
            JALBERIO.Common.Devices.IDeviceFactory factory = JALBERIO.FX.Common.FactoryRepository.GetFactory<JALBERIO.Common.Devices.IDeviceFactory>();
            // ExpressContext is a shared instance, so the selection is saved first and restored in
            // finally, keeping other tests on their own state.
            ExpressContext context = ExpressContext.GetInstance();
            DeviceIOMCouple selected = context.SelectedDeviceIOM;
            context.SelectedDeviceIOM = new DeviceIOMCouple(factory.CreateDevice("FX15", "V2_0"), factory.CreateIOMRepository().SupportedIOMs);
            // ExternalIndex 0 puts this input on the first module.
            DI onModule = new DI(null, eObjectLocalization.IOM, "", null);
            onModule.ExternalIndex = 0;
            DI onController = new DI(null, eObjectLocalization.Device, "", null);
            try
            {
                using (HwIOStep step = new HwIOStep())
                {
                    typeof(HwIOStep).GetMethod("pInitSummary", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(step, new object[] { context });
                    // The parameter types pick this exact overload of pShowChannelsUsage. The call
                    // passes the module input before the controller input, and false means the
                    // step stays invalid.
                    MethodInfo count = typeof(HwIOStep).GetMethod("pShowChannelsUsage", BindingFlags.NonPublic | BindingFlags.Instance, null,
                        new[] { typeof(ExpressContext), typeof(System.Collections.IEnumerable), typeof(int) }, null);
                    Assert.False((bool)count.Invoke(step, new object[] { context, new[] { onModule, onController }, 2 }));
                }
            }
            finally
            {
                // Restored even when an assert throws.
                context.SelectedDeviceIOM = selected;
            }
        }

        /// <summary>
        /// Reads a private instance field by name. A wrong name makes GetField return null and
        /// throws NullReferenceException; a wrong T throws InvalidCastException.
        /// </summary>
        static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }
    }
}
