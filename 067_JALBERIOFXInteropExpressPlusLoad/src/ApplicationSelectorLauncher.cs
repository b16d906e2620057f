/*
 * Builds and shows the modal application selector dialog. The constructor loads the categories
 * from the application model XML file. LaunchDialog then builds a tab container over those
 * categories and the template path, and adds three tabs. It shows a BaseForm over that container
 * and returns the form's result once the dialog has closed.
 */
using System.Windows.Forms;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    public class ApplicationSelectorLauncher
    {
        string m_TemplatePath;

        ApplicationSelector.Utility.DefaultCategories m_categories;
        /// <summary>
        /// Throws IOException when the model file does not exist, so a constructed launcher always
        /// has m_categories assigned before LaunchDialog can run.
        /// </summary>
        public ApplicationSelectorLauncher(string oTemplatePath, string appModelXmlFile)
        {
            m_TemplatePath = oTemplatePath;

            if (System.IO.File.Exists(appModelXmlFile))
            {
                m_categories = new ApplicationSelector.Utility.DefaultCategories(appModelXmlFile);
            }
            else
            {
                throw new System.IO.IOException("Application model file not found: " + appModelXmlFile);
            }
        }

        public IApplicationSelectorResult LaunchDialog()
        {
            // A new container is built on each call, so repeated launches never share tabs or
            // state from an earlier dialog.
            ApplicationSelector.UI.Engine.TabContainerBase Tbc = new ApplicationSelector.UI.Engine.TabContainerBase(m_categories, m_TemplatePath);

            ApplicationSelector.UI.Engine.Tab tab;

            //Create application from template
            tab = new ApplicationSelector.UI.Engine.Tab("Create Application From Template", "1", "Create a new Fx Device application starting from a template", ApplicationSelector.UI.Engine.eTabModel.ApplicationFromTemplate);
            // Tabs are added in the order the dialog should list them; the second and third tabs
            // both pass "2" as their second argument, and they differ only in their text and
            // eTabModel value.
            Tbc.Tabs.Add(tab);

            //Create a new template
            tab = new ApplicationSelector.UI.Engine.Tab("Create New Template", "2", "Create a new generic application template", ApplicationSelector.UI.Engine.eTabModel.NewTemplate);
            Tbc.Tabs.Add(tab);

            //Register / Unregister template
            tab = new ApplicationSelector.UI.Engine.Tab("Install Template", "2", "Install / Uninstall template", ApplicationSelector.UI.Engine.eTabModel.RegisterTemplate);
            Tbc.Tabs.Add(tab);


            ApplicationSelector.UI.BaseForm bForm = new ApplicationSelector.UI.BaseForm(Tbc);

            // ShowDialog blocks until the form closes, so GetResult below reads the state the user
            // left when the dialog ended.
            bForm.ShowDialog();

            return bForm.GetResult();
        }
    }
}
