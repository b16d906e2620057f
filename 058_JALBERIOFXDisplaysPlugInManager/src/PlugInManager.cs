/*
 * Lets a host process create, load, save, compile and remap display application models that travel
 * as serialized strings. Each public call rebuilds an IDisplayApplication through a
 * DisplayApplicationBuilder, whose database kind is picked from the host process name when the
 * instance is built. Create and Load open a modal DisplayPlugIn form for editing. Create, Load and
 * Save serialize the model back to a string. Save, Compile and the form paths also refresh a
 * static statistics string that GetStatisticLog returns. GetCompileLog reads the compiler that
 * Compile stored on the same instance, so Compile must run first.
 */
using System;
using System.Linq;
using System.Text;
using JALBERIO.Common.Utilities;
using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Application;
using System.Windows.Forms;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Compilers;

using JALBERIO.Common.Displays;
using JALBERIO.FX.Displays;

using JALBERIO.FX.Displays.UI;

using JALBERIO.FX.Compilers.Displays;

namespace JALBERIO.FX.Displays.PlugInManager
{
    /// <summary>
    /// Chooses which creation path Create follows; the values are fixed at 0 for Fast and 1 for
    /// Manual.
    /// </summary>
    public enum CreationTypeEnum
    {
        Fast =0,
        Manual=1
    };

    public class PlugInManager
    {
        private DisplayApplicationBuilder _builder;
        private IDisplaysCompiler _compiler;
        /// <summary>
        /// Static, so every instance shares the most recent statistics. It stays empty until a
        /// non-null model is computed. A null model leaves the previous value in place.
        /// </summary>
        private static string _statisticLog = string.Empty;

        /// <summary>
        /// Private, so instances come only from GetInstance.
        /// </summary>
        private PlugInManager(string dbPath)
        {
            DBConnections DBConnection=null;

            System.Diagnostics.Process p = System.Diagnostics.Process.GetCurrentProcess();

            // ProcessName has no file extension, and upper-casing makes the match
            // case-insensitive. For example, a process named "FxBuilder" becomes "FXBUILDER" and
            // gets DBFXBUILDER. Any name not listed falls to DBTest.
            string CRType = p.ProcessName.ToUpper();

            switch (CRType)
            {
                case "FXBUILDER":
                    DBConnection = new DBConnections(dbPath, DBTypeEnum.DBFXBUILDER);
                    break;
                case "VB6":
                    DBConnection = new DBConnections(dbPath, DBTypeEnum.DBFXTool);
                    break;
                default:
                    DBConnection = new DBConnections(dbPath, DBTypeEnum.DBTest);
                    break;
            }

            _builder = new DisplayApplicationBuilder(DBConnection);
            
        }

        /// <summary>
        /// Returns a new instance on each call. The compiler kept for GetCompileLog therefore
        /// belongs only to the instance that ran Compile.
        /// </summary>
        public static PlugInManager GetInstance(string dbPath)
        {
            return new PlugInManager(dbPath);                
        }

        /// <summary>
        /// appType is later cast to FXDisplayMode. The result is the serialized model, or an empty
        /// string when the user cancels the form. Errors are shown in a message box with their
        /// stack trace and then rethrown to the caller.
        /// </summary>
        public string Create(string displayName, string displayFWVer, string ctrlAppl, int appType)
        {
            try
            {
                CreationTypeEnum createType = CreationTypeEnum.Manual;

                // This language code is passed unchanged to the builder for the new model.
                string language = "ita";

                if (createType == CreationTypeEnum.Fast)
                    return this._createFastDisplay(displayName, displayFWVer, language, ctrlAppl, appType);
                else
                    return this._createManual(displayName, displayFWVer, language, ctrlAppl, appType);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Plug-InManager.Create() exception: " + ex.StackTrace);
                throw ex;
            }//catch            
        }

        public string Load(string displApplStream, string ctrlApplStr)
        {
            try
            {
                // The built model is edited in the form, and whatever the form returns is
                // serialized. A cancelled dialog still returns the form's model.
                IDisplayApplication applicationStarted = _builder.Build(displApplStream, ctrlApplStr);
                IDisplayApplication applicationModel = _openUI(applicationStarted);
                return _builder.Serialize(applicationModel);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Plug-InManager.Load() exception: " + ex.StackTrace);
                throw ex;
            }//catch            
        }

        public string Save(string displApplStream, string ctrlApplStr)
        {
            try
            {

                IDisplayApplication appl = _builder.Build(displApplStream, ctrlApplStr);
                // The model accepts a throwaway DisplaysCompiler with a statistics dictionary and
                // an empty GUUID before its statistics are read. This compiler is not stored in
                // _compiler, so GetCompileLog is unaffected.
                appl.AcceptCompiler(new DisplaysCompiler(appl, new StatisticCompilingDictionary(), string.Empty));
                this.computeStatisticLog(appl);
                return _builder.Serialize(appl);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Plug-InManager.Save() exception: " + ex.StackTrace);
                throw ex;
            }//catch            
        }

        /// <summary>
        /// Inits the compilation process
        /// </summary>
        /// <param name="displApplStream">Stream of the Display Application Model</param>
        /// <param name="ctrlApplStr">Stream of the Controller Application Model or null</param>
        /// <param name="appItemsReferences">Stream of all the items references existing in Application</param>
        /// <param name="GUUID">The application GUUID</param>
        /// <param name="enableLog">Enable log generation</param>
        /// <returns>Returns the compilation result as a string</returns>
        public string Compile(string displApplStream, string ctrlApplStr, string appItemsReferences, string GUUID, bool enableLog)
        {
            try
            {
                IDisplayApplication appl = _builder.Build(displApplStream, ctrlApplStr);
                ICompilingDictionary dico = new CompileDictionary(appItemsReferences);
                // Each Compile replaces the stored compiler. If Build or the dictionary throws
                // before this line, the previous compiler stays, and GetCompileLog returns the
                // older log.
                _compiler = new DisplaysCompiler(appl, dico, GUUID);
                
                appl.AcceptCompiler(_compiler);
                this.computeStatisticLog(appl);

                // enableLog is passed through to the compiler, and its result is turned into a
                // string.
                return _compiler.Compile(enableLog).ToString();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Plug-InManager.Compile() exception: " + ex.StackTrace);
                throw ex;
            }//catch
        }

        /// <summary>
        /// Gets the compile log according to the enumeration
        /// </summary>
        /// <remarks>
        /// Control assumes that compilation has been made before using this method.
        /// </remarks>
        /// <param name="logType">The log file desired</param>
        /// <returns>Returns the log file as a string</returns>
        public string GetCompileLog(int logType)
        {
            if (_compiler == null)
                throw new InvalidOperationException("You must compile before asking for a log file");

            // The host's log types are Text = 0 and XML = 1; eLogFormat counts None first.
            return _compiler.GetLog((eLogFormat)(logType + 1)).ToString();
        }

        public string GetStatisticLog()
        {
            return PlugInManager._statisticLog;
        }

        /// <summary>
        /// Has no try/catch and opens no form. Exceptions reach the caller without a message box,
        /// and the statistics log is not changed.
        /// </summary>
        public string RemapKeys(string displApplStream, string appItemsReferences)
        {
            ICompilingDictionary dico = new CompileDictionary(appItemsReferences);
            string res =_builder.RemapKeys(displApplStream, dico);
            return res;
        }

        private string _createManual(string displayName, string displayFWVer, string language, string ctrlAppl, int appType)
        {
            IDisplayApplication applicationStarted = _builder.Build(displayName, displayFWVer, language, ctrlAppl, (FXDisplayMode)appType);

            bool IsCancelled = false;

            // IsCancelled is set inside the overload and decides between returning an empty string
            // and returning the serialized model.
            IDisplayApplication applicationModel = _openUI(applicationStarted, out IsCancelled);
            if (IsCancelled)
                return string.Empty;
            else
                return _builder.Serialize(applicationModel);
        }

        private string _createFastDisplay(string displayName, string displayFWVer, string language, string ctrlAppl, int appType)
        {
            return null;
        }

        /// <summary>
        /// Takes the form's model whatever the dialog result, unlike the cancel-aware overload. The
        /// form is disposed only after GetApplication has read the model.
        /// </summary>
        internal virtual IDisplayApplication _openUI(IDisplayApplication app)
        {
            app.AcceptCompiler(new DisplaysCompiler(app, new StatisticCompilingDictionary(), string.Empty));
            DisplayPlugIn winForm = new DisplayPlugIn(app);
            winForm.ShowDialog();
            IDisplayApplication res_app = winForm.GetApplication();
            winForm.Dispose();
            winForm = null;
            this.computeStatisticLog(res_app);
            return res_app;
        }

        private IDisplayApplication _openUI(IDisplayApplication appl, out bool IsCancelled)
        {
            IsCancelled = false;
            IDisplayApplication res_app=null;
            appl.AcceptCompiler(new DisplaysCompiler(appl, new StatisticCompilingDictionary(), string.Empty));
            DisplayPlugIn winForm = new DisplayPlugIn(appl);
            DialogResult res=winForm.ShowDialog();


            // Counts as cancelled only when the dialog returns Cancel and Apply was never pressed.
            // Pressing Apply and then Cancel keeps the applied model.
            if (res == DialogResult.Cancel && !winForm.ApplyPressed)
            {
                IsCancelled = true;
            }
            else
            {
                res_app = winForm.GetApplication();
            }
            winForm.Dispose();
            winForm = null;
            // On cancel res_app is null, so the statistics log keeps its earlier value.
            this.computeStatisticLog(res_app);
            return res_app;
        }

        /// <summary>
        /// Builds entries of the form "name;value;max|". It writes every Application statistic and
        /// then only the first Memory statistic, because of the break. For example, Application
        /// entry A (3, 10) and Memory entries M (5, 8) and N give "A;3;10|M;5;8|".
        /// </summary>
        private void computeStatisticLog(IDisplayApplication dispApp)
        {
            if (dispApp != null)
            {
                StringBuilder strb = new StringBuilder();
                foreach (IStatisticInfo itemInfo in dispApp.GetStatisticInfos(StatisticType.Application))
                {
                    strb.Append(itemInfo.Name);
                    strb.Append(";");
                    strb.Append(itemInfo.Value);
                    strb.Append(";");
                    strb.Append(itemInfo.MaxValue);
                    strb.Append("|");                    
                }

                foreach (IStatisticInfo itemInfo in dispApp.GetStatisticInfos(StatisticType.Memory))
                {
                    strb.Append(itemInfo.Name);
                    strb.Append(";");
                    strb.Append(itemInfo.Value);
                    strb.Append(";");
                    strb.Append(itemInfo.MaxValue);
                    strb.Append("|");
                    break;
                }
                // Replaces the shared log completely rather than appending to it.
                _statisticLog = strb.ToString();
            }
        }
    }
}
