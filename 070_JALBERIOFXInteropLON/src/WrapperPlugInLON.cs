/*
 * Exposes a COM-callable class whose methods each pass their arguments unchanged to one
 * LONPlugInServer held by the instance, returning the server's results and, through ref
 * parameters, any values the server writes back to the caller.
 */
using System.Runtime.InteropServices;

namespace JALBERIO.FX.Interop.LON
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class WrapperPlugInLON
    {
        [ComVisible(true)]
        public void Initialize(
            ref string deviceName,
            string measureSystem,
            string pathnameSVNTS)
        {
            // deviceName is passed by ref, so any value the server assigns replaces the caller's
            // string.
            server.Initialize(ref deviceName, measureSystem, pathnameSVNTS);
        }
        
        [ComVisible(true)]
        public void LaunchPlugIn(
            string networkProfileStream,
            ref string LONProfileStream)
        {
            // Whatever the server assigns to LONProfileStream is handed back to the COM caller in
            // place of the string it passed in.
            server.LaunchPlugIn(networkProfileStream, ref LONProfileStream);
        }
        
        [ComVisible(true)]
        public void GenerateXIF(
            string networkProfileStream,
            ref string LONProfileStream,
            string fileName)
        {
            server.GenerateXIF(networkProfileStream, ref LONProfileStream, fileName);
        }

        [ComVisible(true)]
        public void GenerateDocumentation(
            string networkProfileStream,
            string LONProfileStream,
            string fileName)
        {
            server.GenerateDocumentation(networkProfileStream, LONProfileStream, fileName);
        }

        [ComVisible(true)]
        public void SynchronizePlugIn(
            string networkProfileStream,
            ref string LONProfileStream,
            ref bool bSynchronized)
        {
            // bSynchronized carries the server's result back by ref.
            server.SynchronizePlugIn(networkProfileStream, ref LONProfileStream, ref bSynchronized);
        }

        [ComVisible(true)]
        public void CompilePlugIn(
            string networkProfileStream,
            string LONProfileStream,
            ref string compiledStream)
        {
            server.CompilePlugIn(networkProfileStream, LONProfileStream, ref compiledStream);
        }
        
        [ComVisible(true)]
        public bool IsDeviceSupported(
            string strDeviceName)
        {
            return server.IsDeviceSupported(strDeviceName);
        }

        [ComVisible(true)]
        public bool IsValid(
            string networkProfileStream,
            string LONProfileStream,
            ref string strReason)
        {
            // strReason is passed by ref so the server can fill it in alongside the bool result.
            return server.IsValid(networkProfileStream, LONProfileStream, ref strReason);
        }

        /// <summary>
        /// Created once per wrapper instance, so every call on one COM object reaches the same
        /// server object.
        /// </summary>
        private FX.UI.LON.LONPlugInServer server = new FX.UI.LON.LONPlugInServer();
    }
}
