/*
 * Holds process-wide conversion settings as static properties that any code can read or overwrite;
 * XmlBuilder reads the master device name and firmware version from here when it looks up protocol
 * commands.
 */
namespace JALBERIO.FX.GatewayConverter
{
    static class Globals
    {
        /// <summary>
        /// Path to the XML database
        /// </summary>
        public static string XmlDBPath
        {
            get
            {
                return ms_strXmlDBPath;
            }
            set
            {
                ms_strXmlDBPath = value;
            }
        }

        public static string MasterDeviceName
        {
            get
            {
                return ms_strMasterDeviceName;
            }

            set
            {
                ms_strMasterDeviceName = value;
            }
        }

        public static string MasterDeviceFirmwareVersion
        {
            get
            {
                return ms_strMasterDeviceFirmwareVersion;
            }
            set
            {
                ms_strMasterDeviceFirmwareVersion = value;
            }
        }

        public static string MeasureSystem
        {
            get
            {
                return ms_strMeasureSystem;
            }
            set
            {
                ms_strMeasureSystem = value;
            }
        }

        #region Local variables
        /// <summary>
        /// All four start as null and stay null until assigned; nothing here checks that they were
        /// set before they are used.
        /// </summary>
        static string ms_strXmlDBPath = null;
        static string ms_strMeasureSystem = null;
        static string ms_strMasterDeviceName = null;
        static string ms_strMasterDeviceFirmwareVersion = null;
        #endregion Local variables
    }
}
