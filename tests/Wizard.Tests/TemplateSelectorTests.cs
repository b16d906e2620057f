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
using Xunit;

namespace Wizard.Tests
{
    public class TemplateSelectorTests
    {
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
                Assert.False(ok.Enabled);

                Field<TextBox>(tab, "_txtName").Text = "Office AHU";
                ComboBox category = Field<ComboBox>(tab, "_cbCategory");
                category.SelectedIndex = category.Items.Cast<object>().ToList().FindIndex(c => c.ToString() == "Ventilation");
                Field<TextBox>(tab, "_txtRevision").Text = "two";
                Assert.True(ok.Enabled);
                form.GetType().GetMethod("_btnOk_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { ok, EventArgs.Empty });

                ICreateTemplateResult result = (ICreateTemplateResult)form.GetResult();
                Assert.Equal(eResultStatus.Completed, result.Status);
                Assert.Equal(eTabModel.NewTemplate, result.TabModel);
                Assert.Equal("Office AHU", result.Name);
                Assert.Equal("Ventilation", result.Category);
                Assert.Equal("VENT-01", result.Model);
                Assert.Equal(new Version(1, 0, 0), result.Revision);
            }
        }

        /// <summary>
        /// G17 as far as it runs: FX Builder's express entry opens "Create Application From Template" on the template
        /// folder, the user picks the catalogue's AHU template and Ok; the express wizard opens on it, Next configures
        /// it, Next chooses displays and protocol (the device filters run), Cancel on the device step: the cancelled
        /// status comes back and no application is written.
        /// </summary>
        [Fact]
        public void SelectorHandsTheChosenTemplateToTheWizard()
        {
            string templates = Path.Combine(Path.GetTempPath(), "SelectorTests_" + Guid.NewGuid().ToString("N"));
            string folder = Path.Combine(templates, "cat_AirHandling", "AHU");
            Directory.CreateDirectory(folder);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StdApplicationDB", "cat_AirHandling", "AHU", "AHU.apt"), Path.Combine(folder, "AHU.apx"));
            JALBERIO.FX.Interop.ExpressPlusLoader.ExpressPlusLoader loader = new JALBERIO.FX.Interop.ExpressPlusLoader.ExpressPlusLoader();
            loader.Initialize(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"), templates, "SI");
            string listed = null;
            string[] titles = new string[3];
            Host.WhenShown<Form>(form =>
            {
                ListView list = form.Controls.Find("_lvTemplates", true).OfType<ListView>().Single();
                listed = list.Items[0].Text;
                list.Items[0].Selected = true;
                form.GetType().GetMethod("_btnOk_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });
                Host.WhenShown<JALBERIO.FXBuilder.Plugins.Express.UI.Workflow.WorkflowForm>(wizard =>
                {
                    Label title = (Label)wizard.Controls.Find("lblTitle", true)[0];
                    titles[0] = title.Text;
                    Host.Click(wizard, "btnNext");
                    titles[1] = title.Text;
                    Host.Click(wizard, "btnNext");
                    titles[2] = title.Text;
                    Host.Click(wizard, "btnCancel");
                });
            }, "BaseForm");

            JALBERIO.FX.Interop.ExpressPlusLoader.IExpressResult result = loader.LaunchExpress(ModelsFile, templates);

            Assert.Equal("AHU Sample", listed);
            Assert.Equal(new[] { "Configure", "Interface", "Target device" }, titles);
            Assert.Equal(1, result.Status);
            Assert.Empty(Directory.GetFiles(templates, "*.apd"));
        }

        /// <summary>
        /// G17 to the end: FX Builder runs the express wizard on a template; Next through configure, interface (the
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
            loader.Initialize(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"), output, "SI");
            string titles = "", device = null;
            Host.WhenShown<JALBERIO.FXBuilder.Plugins.Express.UI.Workflow.WorkflowForm>(wizard =>
            {
                Label title = (Label)wizard.Controls.Find("lblTitle", true)[0];
                for (int step = 0; step < 5 && wizard.Visible; step++)
                {
                    titles += title.Text + ";";
                    if (title.Text == "Target device")
                        device = wizard.Controls.Find("pnlStep", true)[0].Controls[0].Controls.OfType<ListView>().Single().SelectedItems[0].Text;
                    Host.Click(wizard, "btnNext");
                }
                if (wizard.Visible)
                    Host.Click(wizard, "btnCancel");
            });

            JALBERIO.FX.Interop.ExpressPlusLoader.AppFromTemplateResult result =
                loader.LaunchAppFromTemplate(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUTemplate.apx"), "", output, null);

            Assert.Equal("Configure;Interface;Target device;Configure Hardware I/O;Generate application;", titles);
            Assert.Equal("FX15", device);
            Assert.Equal(0, result.Status);
            Assert.Equal(Path.Combine(output, "AHUTemplate.apd"), result.ApplicationFile);
            IApplication app = new ApdManager().LoadApplication(result.ApplicationFile, new ParseContext(true), null);
            Assert.Equal(new object[] { "AHU Sample", "FX15", eMeasureSystem.SI }, new object[] { app.Header.Name, app.DeviceApplications[0].Device.Name, app.Header.UnitSystem });
            Assert.Equal(6, app.NetworkProfile.NetworkItems.Count);
            Assert.Contains(((IContainerElement)app.DeviceApplications[0]).AppElements, e => e.SwID == "O_AI_ID");
        }

        static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }
    }
}
