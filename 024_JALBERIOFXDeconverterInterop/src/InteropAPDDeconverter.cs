/*
 * Exposes to COM a wrapper that turns an APD file into old-profile XML text by passing it, with a
 * previously set SNVT file, to DeConverterServer.
 */
using System.Windows;
using System.Runtime.InteropServices;
using JALBERIO.FX.AppDeconverter;

namespace JALBERIO.FX.Deconverter.Interop
{
    [ComVisible(true)]
    public class InteropAPDDeconverter
    {
        private string _snvtFile;
        
        [ComVisible(true)]
        public string SNVTFile
        {
            set { _snvtFile = value; }
        }

        [ComVisible(true)]
        public string ConvertToOldProfileFormat(string APDFile)
        {
            // Set SNVTFile first, because the converter receives whatever _snvtFile holds,
            // including null.
            return DeConverterServer.DeConvert(APDFile, _snvtFile).OuterXml.ToString();
        }

    }
}
