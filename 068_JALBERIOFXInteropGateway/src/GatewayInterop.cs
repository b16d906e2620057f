/*
 * Exposes gateway XML loading, saving and old-format conversion to COM clients. Init must run
 * first: it builds the plug-in manager that SaveGatewayXml and LoadGatewayXml use, and passes the
 * same four settings to GwConverter.Init. IsOldGatewayFormat and ConvertAPD create a fresh
 * converter on each call.
 */
using System.Windows.Forms;

using JALBERIO.FX.UI.Gateway;
using JALBERIO.FX.GatewayConverter;

namespace JALBERIO.FX.Interop.Gateway
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class GatewayInterop
    {
        /// <summary>
        /// Stays null until Init runs, so calling SaveGatewayXml or LoadGatewayXml before Init
        /// throws a NullReferenceException.
        /// </summary>
        private GWPlugInManager m_oGwPlugInManager;

        public GatewayInterop()
        {
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void Init(string sDbpath, string strMeasureSystem, string strMasterDeviceName, string strMasterDeviceFirmwareVersion)
        {
            m_oGwPlugInManager = new GWPlugInManager(sDbpath, strMeasureSystem, strMasterDeviceName, strMasterDeviceFirmwareVersion);
            GwConverter.Init(sDbpath, strMeasureSystem, strMasterDeviceName, strMasterDeviceFirmwareVersion);
        }

        //
        // Returns: string.
        //
        [System.Runtime.InteropServices.ComVisible(true)]
        public string SaveGatewayXml(string strXmlGwDevice, int nAddress)
        {
            // Returns the node's serialized markup as a string, so COM callers get plain text
            // rather than an XML object.
            return m_oGwPlugInManager.XmlSaveForFxBuilder(strXmlGwDevice, nAddress).OuterXml;
        }

        //
        // Returns: string.
        //
        [System.Runtime.InteropServices.ComVisible(true)]
        public string LoadGatewayXml(string strXmlGwDevice)
        {
            return m_oGwPlugInManager.BuildXmlStreamForFxBuilder(strXmlGwDevice).OuterXml;
        }

        //
        // Returns: true if the file is old gateway format, false if the file is not old gateway format.
        //
        [System.Runtime.InteropServices.ComVisible(true)]
        public bool IsOldGatewayFormat(string strFileName)
        {
            // No output path is given because this call only inspects the input file.
            GwConverter oGwConverter = new GwConverter(strFileName, null);
            return oGwConverter.IsOldGatewayFormat();
        }

        //
        // Returns: true if the file is converted in a valid gateway format, false if a conversion error occur.
        //
        [System.Runtime.InteropServices.ComVisible(true)]
        public bool ConvertAPD(string strInputFile, string strOutputFile)
        {
            GwConverter oGwConverter = new GwConverter(strInputFile, strOutputFile);
            oGwConverter.ConvertAPD();

            // Errors take precedence over warnings: if there are any errors, nothing is saved and
            // false is returned.
            if (oGwConverter.ErrorsCount > 0)
            {
                MessageBox.Show("Gateways conversion failed:\n\n" + oGwConverter.GetErrorsDescription(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                return false;
            }
            else if(oGwConverter.WarningsCount > 0)
            {
                // The message box blocks until the user dismisses it, and only then is the
                // converted output saved.
                MessageBox.Show("Gateways conversion succeeded with the following warnings (see log file):\n\n" + oGwConverter.GetWarningDescription(), "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                oGwConverter.Save();

                return true;
            }
            else
            {
                // A clean conversion saves without showing the user anything.
                oGwConverter.Save();

                return true;
            }            
        }
    }
}
