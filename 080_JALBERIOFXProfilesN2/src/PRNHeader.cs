/*
 * Reads the project block of a report file produced by PRNBuilder, keeping the engineering units,
 * device and application values for lookup through read-only properties. All parsing happens in
 * the constructor, which consumes lines from the given reader, so the reader is left just after
 * the block's terminating blank line, or at end of stream, for whatever reads the point tables
 * next.
 */
namespace JALBERIO.FX.Profiles.N2
{
    using System.IO;

    using JALBERIO.Common.Network.N2;
    using JALBERIO.Common.UoM;

    internal class PRNHeader : IPRNHeader
    {
        private const string PROJECT_INFORMATION    = "PROJECT INFORMATION";
        private const string ENG_UNITS              = "Engineering Units";
        private const string DEV_GROUP              = "Device Group"; 
        private const string DEV_NAME               = "Device Name"; 
        private const string APP_GROUP              = "Application Group";
        private const string APP_NAME               = "Application Name";

        private string _engUnits;
        private string _deviceGroup;
        private string _deviceName;
        private string _applGroup;
        private string _applName;

        /// <summary>
        /// Skips lines until one equals PROJECT INFORMATION exactly, then treats each line as key
        /// and value until a blank line or end of stream. If the heading never appears, the whole
        /// stream is read and every property stays null.
        /// </summary>
        public PRNHeader(StreamReader sr)
        {
            string sLine;

            bool bScan = true;
            while (bScan)
            {
                sLine = sr.ReadLine();
                if (sLine == null)
                    break;
                if (sLine == PROJECT_INFORMATION)
                {
                    while (bScan)
                    {
                        sLine = sr.ReadLine();
                        if (sLine == null || sLine.Trim().Length == 0)
                        {
                            bScan = false;
                            break;
                        }

                        // The key is the text before the first colon, trimmed, so keys match
                        // whatever padding PRNBuilder adds; lines with other keys, such as the
                        // configuration file and date, are ignored.
                        string sKey = sLine.Split(':')[0].Trim();

                        if (sKey == ENG_UNITS)
                        {                            
                            // For "   Engineering Units  : Metric (Degrees C)" the value after the
                            // colon trims to "Metric (Degrees C)" and its first word gives
                            // "Metric".
                            _engUnits = sLine.Split(':')[1].Trim().Split(' ')[0];
                        }
                        if (sKey == DEV_GROUP)
                        {
                            // Only the text between the first and second colon is kept, trimmed.
                            _deviceGroup = sLine.Split(':')[1].Trim();
                        }
                        if (sKey == DEV_NAME)
                        {
                            _deviceName = sLine.Split(':')[1].Trim();
                        }
                        if (sKey == APP_GROUP)
                        {
                            _applGroup = sLine.Split(':')[1].Trim();
                        }
                        if (sKey == APP_NAME)
                        {
                            _applName = sLine.Split(':')[1].Trim();
                        }
                    }
                }
            }
        }

        public string EngineeringUnits
        {
            get { return _engUnits; }
        }

        public string DeviceGroup 
        {
            get { return _deviceGroup; }
        }

        public string DeviceName
        {
            get { return _deviceName; }
        }

        public string ApplicationGroup
        {
            get { return _applGroup; }
        }

        public string ApplicationName
        {
            get { return _applName; }
        }
    }
}
