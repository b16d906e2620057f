/*
 * Exposes a COM-visible bridge to the trends plug-in manager: Initialize builds a manager from a
 * database path, device name and firmware version, and LaunchPlugIn or Compile then loads an XML
 * string into it and returns a result through the ref argument. Both calls drop the manager and
 * force a collection afterwards, so Initialize must run again before each later call.
 */
using System.Xml;
using JALBERIO.FX.UI.Trends;

namespace JALBERIO.FX.Interop.Trends
{
    public class TrendsInterop
    {
        /// <summary>
        /// Null until Initialize runs, and null again after each LaunchPlugIn or Compile; calling
        /// either in that state throws NullReferenceException.
        /// </summary>
        private UIPlugInManager _UIPlugInManager;

        [System.Runtime.InteropServices.ComVisible(true)]
        public void Initialize(string dbPath, string deviceName, string fwVersion)
        {
            _UIPlugInManager = new JALBERIO.FX.UI.Trends.UIPlugInManager();
            _UIPlugInManager.Initialize(dbPath, deviceName, fwVersion);
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void LaunchPlugIn(string apxStream, ref string trendStream)
        {
            System.Xml.XmlDocument apxDoc = new System.Xml.XmlDocument();
            // A malformed string throws XmlException here, before the manager is used or cleared,
            // so it stays ready for a retry.
            apxDoc.LoadXml(apxStream);
            _UIPlugInManager.LoadInteropFile(apxDoc);
            _UIPlugInManager.LaunchPlugIn(ref trendStream);

            _UIPlugInManager = null;
            // Collecting and then waiting for finalizers lets the released manager's finalizers
            // run before control returns to the COM caller.
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void Compile(string exportInfoStream, int stringAreaOffset, ref string export)
        {
            System.Xml.XmlDocument exportInfoDoc = new System.Xml.XmlDocument();
            exportInfoDoc.LoadXml(exportInfoStream);

            _UIPlugInManager.LoadInteropFile(exportInfoDoc);
            _UIPlugInManager.CompileTrendsArea(stringAreaOffset, ref export);

            _UIPlugInManager = null;
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
        }

    }
}
