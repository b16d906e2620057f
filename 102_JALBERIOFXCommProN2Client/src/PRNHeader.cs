/*
 * Reads the project-information block at the top of a PRN text file into five strings: engineering
 * units, device group, device name, application group and application name. The strings can also
 * be passed straight to the first constructor. The stream constructor skips lines until one equals
 * "PROJECT INFORMATION" exactly, then reads "key: value" lines until a blank line or end of
 * stream. It leaves the reader just past that block, so the caller goes on reading the rest of the
 * file from there. Keys it does not recognise are ignored, and fields whose keys never appear stay
 * null.
 */
using System;
using System.IO;

using JALBERIO.Common.Network.N2;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// The stream constructor fills fields only from the first block that ends in a blank line; the
    /// properties return whatever was set.
    /// </summary>
    class PRNHeader : IPRNHeader
    {
        #region Constants
        const string  PROJECT_INFORMATION = "PROJECT INFORMATION";
        const string ENG_UNITS = "Engineering Units";
        const string DEV_GROUP = "Device Group";
        const string DEV_NAME = "Device Name";
        const string APP_GROUP = "Application Group";
        const string APP_NAME = "Application Name";
        #endregion Constants

        //fields
        string _engUnits;
        string _deviceGroup;
        string _deviceName;
        string _applGroup;
        string _applName;

        public PRNHeader(string engUnits, string deviceGroup, string deviceName, string applGroup, string applName)
        {
            _engUnits = engUnits;
            _deviceGroup = deviceGroup;
            _deviceName = deviceName;
            _applGroup = applGroup;
            _applName = applName;
        }

        /// <summary>
        /// If the marker line never appears, this reads the whole stream and the reader is left at
        /// its end.
        /// </summary>
        public PRNHeader(StreamReader sr)
        {
            string line;

            // Shared by both loops: clearing it in the inner loop also ends the outer search, so
            // only one block is read.
            bool header = true;
            while(header)
            {
                line = sr.ReadLine();
                if (line == null)
                {
                    // End of stream before the marker was found.
                    break;
                }
                if (line == PROJECT_INFORMATION )
                {
                    while (header)
                    {
                        line = sr.ReadLine();

                        // A blank line ends the block. If the file ends inside the block, line is
                        // null and the block ends there too.
                        if (line == null || line.Trim().Length == 0)
                        {
                            header = false;
                            break;
                        }

                        // The key is the text before the first colon, trimmed. A line with no
                        // colon yields the whole trimmed line as its key.
                        string leftSideKey = (line.Split(':'))[0].Trim();

                        if (leftSideKey == ENG_UNITS)
                        {
                            // Keeps only the first space-separated word of the value. For example,
                            // "Engineering Units: SI metric" gives "SI".
                            _engUnits = (line.Split(':'))[1].Trim().Split(' ')[0];
                        }

                        if (leftSideKey == DEV_GROUP)
                        {
                            // The value is the text between the first and second colon, trimmed,
                            // so any part after a second colon is dropped.
                            _deviceGroup = (line.Split(':'))[1].Trim();
                        }

                        if (leftSideKey == DEV_NAME)
                        {
                            _deviceName = (line.Split(':'))[1].Trim();
                        }

                        if (leftSideKey == APP_GROUP)
                        {
                            _applGroup = (line.Split(':'))[1].Trim();
                        }

                        if (leftSideKey == APP_NAME)
                        {
                            _applName = (line.Split(':'))[1].Trim();
                        }
                    }
                }

            }
        }

        public string EngineeringUnits
        { 
            get
            {
                return _engUnits;
            }
        }//read-only

        public string DeviceGroup
        { 
            get
            {
                return _deviceGroup;
            }
        }//read-only

        public string DeviceName
        { 
            get
            {
                return _deviceName;
            }
        }//read-only

        public string ApplicationGroup
        { 
            get
            {
                return _applGroup;
            }
        }//read-only

        public string ApplicationName
        { 
            get
            {
                return _applName;
            }
        }//read-only
    }
}
