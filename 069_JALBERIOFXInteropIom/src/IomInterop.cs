/*
 * Exposes an IomPlugInManager to COM callers: Init builds it from a database path, measure system
 * and master device details, then the save and load methods hand device XML strings to it and
 * return its results.
 */
using System.Runtime.InteropServices;
using JALBERIO.FX.UI.Iom;

namespace JALBERIO.FX.Interop.Iom
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IomInterop
    {
        /// <summary>
        /// Stays null until Init runs, so SaveIomXml and LoadIomXml throw a NullReferenceException
        /// if called first.
        /// </summary>
        IomPlugInManager m_oIomPlugInManager = null;

        [ComVisible(true)]
        public void Init(string sDbpath, string strMeasureSystem, string strMasterDeviceName, string strMasterDeviceFirmwareVersion) 
        {
            // Each call replaces any earlier manager.
            m_oIomPlugInManager = new IomPlugInManager(sDbpath, strMeasureSystem, strMasterDeviceName, strMasterDeviceFirmwareVersion);
        }

        [ComVisible(true)]
        public string SaveIomXml(string strXmlIomDevice, int nAddress)
        {
            return m_oIomPlugInManager.XmlSaveForFxBuilder(strXmlIomDevice, nAddress);
        }

        [ComVisible(true)]
        public string LoadIomXml(string strXmlIomDevice)
        {
            return m_oIomPlugInManager.BuildXmlStreamForFxBuilder(strXmlIomDevice);
        }
    }
}
