/*
 * Exposes a COM-callable wrapper that forwards each call, with its arguments unchanged, to one
 * UIPlugInServer created with the object and held in a field. Callers use Initialize first, then
 * the query, synchronize, documentation and compile calls; LaunchPlugIn releases the server and so
 * has to come last.
 */
namespace JALBERIO.FX.Interop.BACnet
{
    using System.Runtime.InteropServices;
    using JALBERIO.FX.UI.BACnet;

    [ComVisible(true)]
    public class BACnetInterop
    {
        #region Constructor/Destructor
        public BACnetInterop()
        {
        }
        #endregion

        #region Public Method
        [ComVisible(true)]
        public void Initialize(string appName, string devName, string fwVersion, string UoM, string dbPath)
        {
            // The sixth argument is always false here, so COM callers cannot set it.
            _Server.Initialize(appName, devName, fwVersion, UoM, dbPath, false);
        }

        [ComVisible(true)]
        public string DeviceSupported(string deviceName)
        {
            return _Server.DeviceSupported(deviceName);
        }

        [ComVisible(true)]
        public void LaunchPlugIn(string BACnetAppStream, ref string BACnetProfileStream)
        {
            _Server.LaunchPlugIn(BACnetAppStream, ref BACnetProfileStream);
            // Clears the only server reference, so any later call on this instance throws
            // NullReferenceException.
            _Server = null;
        }

        [ComVisible(true)]
        public void SynchronizeProfile(string BACnetAppStream, ref string BACnetProfileStream)
        {
            _Server.Synchronize(BACnetAppStream, ref BACnetProfileStream);
        }

        [ComVisible(true)]
        public void GenerateDocumentation(string BACnetAppStream, string BACnetProfileStream, string fileName)
        {
            _Server.GenerateDocumentation(BACnetAppStream, BACnetProfileStream, fileName);

        }

        [ComVisible(true)]
        public void CompileProfile(string compilingInfoStream, string BACnetAppStream, ref string BACnetStream, ref string logger)
        {
            _Server.Compile(compilingInfoStream, BACnetAppStream, ref BACnetStream, ref logger);
        }
        #endregion

        #region Private Member
        /// <summary>
        /// Built at construction, so each wrapper instance owns exactly one server shared by all
        /// its methods.
        /// </summary>
        private UIPlugInServer _Server = new UIPlugInServer();
        #endregion
    }
}
