namespace JALBERIO.FX.Interop.Displays
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices;

    using  JALBERIO.FX.Displays.PlugInManager;

    /// <summary>
    /// Exposed to COM so the engineering tool can create it with the public parameterless
    /// constructor and then call Initialize with the database folder.
    /// </summary>
    [ComVisible(true)]
    public class DisplaysInterop
    {
        private PlugInManager _manager;
        private string _dbPath;

        /// <summary>
        ///   Initializes a new instance of the <see cref = "DisplaysInterop" /> class.
        /// </summary>
        public DisplaysInterop()
        {            
        }

        /// <summary>
        /// Must be called before any other member; until it succeeds every other method throws,
        /// because _manager is only set here.
        /// </summary>
        public void Initialize(string dbPath)
        {
            // The path is stored before the existence check, so a failed call still leaves _dbPath
            // set while _manager stays as it was.
            _dbPath = dbPath;
            if (Directory.Exists(dbPath))
            {
                // The manager comes from PlugInManager.GetInstance rather than a constructor, so
                // the same database folder may share one manager across interop objects.
                _manager = PlugInManager.GetInstance(dbPath);
            }
            else throw new DirectoryNotFoundException("Directory : " + dbPath + " not found.");
        }
        /// <summary>
        /// Creates Display application data.
        /// </summary>
        /// <param name="displayName">Name of a new Display Application.</param>
        /// <param name="displayFWVer">Firmware version of the target display.</param>
        /// <param name="ctrlApplStr">Control application object structure.</param>
        /// <param name="appType">Application type.</param>
        /// <returns>Displays' serialized, resolved and XML escaped Execution Data directly as XML string.</returns>
        public string Create(
            string displayName, 
            string displayFWVer, 
            string ctrlApplStr,
            int appType)
        {
            // The empty default is never returned: the method either returns the manager's result
            // or throws.
            string displayAppStr = "";

            if (_manager != null)
            {
                displayAppStr =  _manager.Create(
                    displayName, displayFWVer, ctrlApplStr, appType);
            }
            else
            {
                // The message names Init, but the method to call is Initialize; until it has run,
                // _manager is null.
                throw new InvalidProgramException("The interop object has to be initialized using Init method");
            }
            return displayAppStr;
        }
        /// <summary>
        /// Loads Displays' serialized, resolved and XML escaped Execution Data.
        /// </summary>
        /// <param name="displApplStream">Displays' serialized, resolved and XML escaped Execution Data.</param>
        /// <param name="ctrlApplStr">Control application, XML string.</param>
        /// <returns>The updated Displays XML.</returns>
        public string Load( string displApplStream, 
                            string ctrlApplStr)
        {
            string displayAppStr = "";

            if (_manager != null)
            {
                displayAppStr = _manager.Load(displApplStream, ctrlApplStr);
            }
            else
            {
                throw new InvalidProgramException("The interop object has to be initialized using Init method");
            }
            return displayAppStr;
        }
        /// <summary>
        /// Save Displays App XML.
        /// </summary>
        /// <param name="displApplStream">Displays project, XML string.</param>
        /// <param name="ctrlApplStr">Control application, XML string.</param>
        /// <returns>The updated Displays XML.</returns>
        public string Save( string displApplStream, 
                            string ctrlApplStr)
        {
            string displayAppStr = "";

            if (_manager != null)
            {
                displayAppStr = _manager.Save(displApplStream, ctrlApplStr);
            }
            else
            {
                throw new InvalidProgramException("The interop object has to be initialized using Init method");
            }
            return displayAppStr;
        }
        /// <summary>
        /// Remaps the keys.
        /// </summary>
        /// <param name="displApplStream">Displays' serialized, resolved and XML escaped Execution Data.</param>
        /// <param name="appItemsReferences">The application items.</param>
        /// <returns>Updated Execution Data.</returns>
        public string RemapKeys(string displApplStream,
                                string appItemsReferences)
        {

            string displayAppStr = "";

            if (_manager != null)
            {
                displayAppStr = _manager.RemapKeys(displApplStream, appItemsReferences);
            }
            else
            {
                throw new InvalidProgramException("The interop object has to be initialized using Init method");
            }
            return displayAppStr;
        }
        /// <summary>
        /// The Facility Explorer Displays Compiler.
        /// </summary>
        /// <param name="displApplStream">Displays' serialized, resolved and XML escaped Execution Data.</param>
        /// <param name="ctrlApplStr">Control application, XML string.</param>
        /// <param name="appItemsReferences">The Facility Explorer application items.</param>
        /// <param name="GUUID">The application's unique identifier.</param>
        /// <param name="enableLog">If set to <c>true</c> [enable log].</param>
        /// <returns>CDA file.</returns>
        public string Compile(
                string displApplStream,
                string ctrlApplStr,
                string appItemsReferences,
                string GUUID,
                bool enableLog)
        {

            string displayCda = "";

            if (_manager != null)
            {
                // The GUUID and enableLog values are passed through unchanged; this class does not
                // check them before compiling.
                displayCda = _manager.Compile(displApplStream, ctrlApplStr, appItemsReferences, GUUID, enableLog);
            }
            else
            {
                throw new InvalidProgramException("The interop object has to be initialized using Init method");
            }
            return displayCda;
        }

        /// <summary>
        /// The log is read from the shared manager, so it reflects whichever compile that manager
        /// ran last, not necessarily one made through this object.
        /// </summary>
        public string GetCompileLog(int logType)
        {
            // This throws InvalidOperationException, while the other methods throw
            // InvalidProgramException when Initialize has not run; COM callers see different error
            // codes for the same cause.
            if (_manager == null)
                throw new InvalidOperationException("You must instantiate a Plug-In Manager and compile, before asking for a log file");
            return  _manager.GetCompileLog(logType);
        }
        /// <summary>
        /// Like GetCompileLog, this needs Initialize to have run and a compile to make the
        /// statistics meaningful.
        /// </summary>
        public string GetStatisticLog()
        {
            if (_manager == null)
                throw new InvalidOperationException("You must instantiate a Plug-In Manager and compile, before asking for a log file");
            return _manager.GetStatisticLog();
        }
    }
}
