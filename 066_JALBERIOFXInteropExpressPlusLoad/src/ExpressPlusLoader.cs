/*
 * Entry point for a COM host. Initialize stores the database, template and unit-system settings;
 * LaunchExpress then shows the template selector and acts on the tab the user completed. Only a
 * completed create-from-template choice goes on to LaunchAppFromTemplate, which runs the wizard
 * with the stored settings and reads its outcome from an XML string. The other tabs turn their
 * selector result straight into a COM result object. Failures in either dialog are rethrown as
 * ExpressProxyException, with the original exception kept as the inner one.
 */
using System;
using System.Runtime.InteropServices;
using System.Xml;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader
{
    /// <summary>
    /// COM entry of the express plug-in: the template selector (067) and the express wizard (096)
    /// that creates an application from the chosen template.
    /// </summary>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class ExpressPlusLoader
    {
        private string m_DBPath;
        private string m_TemplatesPath;
        private string m_UoMSystem;

        /// <summary>
        /// Call this before either launch method, since both read these fields and pass them on
        /// unchanged.
        /// </summary>
        public void Initialize(string dbPath, string templatesPath, string UoMSystem)
        {
            m_DBPath = dbPath;
            m_TemplatesPath = templatesPath;
            m_UoMSystem = UoMSystem;
        }

        /// <summary>
        /// Opens the template selector; a template chosen for a new application goes on to the
        /// express wizard.
        /// </summary>
        public IExpressResult LaunchExpress(string appModelXmlFile, string outputPath)
        {
            IApplicationSelectorResult res;
            try
            {
                res = new ApplicationSelectorLauncher(m_TemplatesPath, appModelXmlFile).LaunchDialog();
            }
            catch (Exception ex)
            {
                throw new ExpressProxyException("The template selector failed: " + ex.Message, ex);
            }

            // Cancelled or failed selections return only their status code, cast from the
            // selector's enum.
            if (res.Status != eResultStatus.Completed)
                return new ExpressResult((int)res.Status);

            switch (res.TabModel)
            {
                case eTabModel.ApplicationFromTemplate:
                    IApplicationFromTemplateResult appRes = (IApplicationFromTemplateResult)res;
                    // Only the first skin is passed on; with no skins the wizard gets an empty
                    // string.
                    string skin = appRes.SkinFiles.Length > 0 ? appRes.SkinFiles[0] : string.Empty;
                    return LaunchAppFromTemplate(appRes.ApxFile, skin, outputPath, appRes.ApdToSync);
                case eTabModel.NewTemplate:
                    return new CreateAppTemplateResult((ICreateTemplateResult)res);
                case eTabModel.RegisterTemplate:
                    IAppWizardsSettingsResult settings = (IAppWizardsSettingsResult)res;
                    // The preferences result takes its status from the selector, which is
                    // Completed at this point, and copies the selector's settings one field at a
                    // time.
                    AppWizardsPreferencesResult pref = new AppWizardsPreferencesResult((int)res.Status);
                    pref.OutputPath = settings.OutputPath;
                    pref.RequiredProtocolSupportFile = settings.RequiredProtocolSupportFile;
                    pref.RequiredProtocolDocumentation = settings.RequiredProtocolDocumentation;
                    pref.RequiredHwIODocumentation = settings.RequiredHwIODocumentation;
                    return pref;
                default:
                    return new ExpressResult((int)res.Status);
            }
        }

        /// <summary>
        /// Runs the express wizard on a template; the result names the application file written.
        /// </summary>
        public AppFromTemplateResult LaunchAppFromTemplate(string templateFile, string skinFile, string outputPath, string apdToSync)
        {
            JALBERIO.FXBuilder.Plugins.Express.UI.Launcher launcher = new JALBERIO.FXBuilder.Plugins.Express.UI.Launcher();
            try
            {
                launcher.Show(templateFile, skinFile, m_DBPath, false, m_UoMSystem, outputPath, apdToSync);
            }
            catch (Exception ex)
            {
                throw new ExpressProxyException("The express wizard failed: " + ex.Message, ex);
            }

            AppFromTemplateResult result = new AppFromTemplateResult();
            string xml = launcher.WorkFlowResult();
            // A null or empty workflow result leaves the result as constructed. Otherwise the text
            // must hold ExpressResults/Result; for example, a Result with OperationStatus="0"
            // gives Status 0 and the file named in TargetApdFileName.
            if (!string.IsNullOrEmpty(xml))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(xml);
                XmlElement node = (XmlElement)doc.SelectSingleNode("ExpressResults/Result");
                // A missing attribute reads as an empty string, which int.Parse rejects with a
                // FormatException.
                result.Status = int.Parse(node.GetAttribute("OperationStatus"));
                result.ApplicationFile = node.GetAttribute("TargetApdFileName");
            }
            return result;
        }
    }
}
