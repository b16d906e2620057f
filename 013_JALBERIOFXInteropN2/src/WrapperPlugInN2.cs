/*
 * Wraps one server object in a COM-visible class so COM clients can call it. The constructor
 * creates the server, and each public method passes its arguments unchanged to the server method
 * of the same name, with no checks of its own. Results come back either as a return value or
 * through ref parameters that the server can overwrite.
 */
namespace JALBERIO.FX.Interop.N2
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class WrapperPlugInN2
    {
        // Instance variables
        JALBERIO.FX.UI.N2.PlugInServer server;

        // Ctor
        public WrapperPlugInN2()
        {
            // The server is created once per wrapper, and every later call goes to this same
            // instance, so any state the server keeps between calls lives here.
            server = new JALBERIO.FX.UI.N2.PlugInServer();
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void Initialize(string deviceName, string firmwareVersion, string measureSystem, string pathnameSVNTS)
        {
            server.Initialize(deviceName, firmwareVersion, measureSystem, pathnameSVNTS);
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void LaunchPlugIn(string networkProfileStream, ref string n2ProfileStream)
        {
            // n2ProfileStream is passed by ref, so any value the server writes back replaces the
            // caller's string.
            server.LaunchPlugIn(networkProfileStream, ref n2ProfileStream);
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void GeneratePRN(string networkProfileStream, string n2ProfileStream, string fileName)
        {
            server.GeneratePRN(networkProfileStream, n2ProfileStream, fileName);
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void GenerateDocumentation(string networkProfileStream, string n2ProfileStream, string fileName)
        {
            server.GenerateDocumentation(networkProfileStream, n2ProfileStream, fileName);
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void SynchronizePlugIn(string networkProfileStream, ref string n2ProfileStream, ref bool bSynchronized)
        {
            // Both the profile string and bSynchronized are ref, so the caller reads the server's
            // outcome from them after the call.
            server.SynchronizePlugIn(networkProfileStream, ref n2ProfileStream, ref bSynchronized);
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void CompilePlugIn(string networkProfileStream, string n2ProfileStream, ref string compiledStream, ref string compiledStreamExt)
        {
            // Both compiled outputs come back through ref strings rather than a return value.
            server.CompilePlugIn(networkProfileStream, n2ProfileStream, ref compiledStream, ref compiledStreamExt);
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public bool IsDeviceSupported(string strDeviceName)
        {
            // The server's bool result is returned as is.
            return server.IsDeviceSupported(strDeviceName);
        }
    }
}
