/*
 * Holds the driver's configuration and persists it as key=value lines in the General section of an
 * INI file. SerializeFileIni calls the Windows profile-string functions. When kernel32 or the
 * entry point cannot be loaded, it reads or rewrites the file itself. BACnetDriverSettings owns
 * one object per area (IP, MSTP, PTP, general), builds the file path from the application base
 * directory and forwards load or save to each area in turn. Clone produces independent copies,
 * while Copy adopts another object's areas by reference.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.IO.Ports;

namespace JALBERIO.BACnet.Driver.BacDoc
{
    /// <summary>
    /// serializes .ini file
    /// </summary>
    public class SerializeFileIni
    {
        /// <summary>
        /// Binding to these functions happens at the first call, so a missing library shows up as
        /// an exception that the wrappers below catch before switching to the fallback.
        /// </summary>
        [DllImport("Kernel32.dll", EntryPoint = "WritePrivateProfileString")]
        private static extern bool _writePrivateProfileString(string sectionName, string paramName, string value, string fileName);
        [DllImport("Kernel32.dll", EntryPoint = "GetPrivateProfileString")]
        private static extern int _getPrivateProfileString(string sectionName, string paramName, string defaultValue, StringBuilder buf, int size, string fileName);

        /// <summary>
        /// Where kernel32 is missing (Mono on Linux) the INI file is read and written here.
        /// </summary>
        public static bool WritePrivateProfileString(string sectionName, string paramName, string value, string fileName)
        {
            try
            {
                return _writePrivateProfileString(sectionName, paramName, value, fileName);
            }
            catch (DllNotFoundException)
            {
            }
            catch (EntryPointNotFoundException)
            {
            }
            // Fallback path: the whole file is loaded into memory, edited as a list of lines and
            // written back in full.
            System.Collections.Generic.List<string> lines = new System.Collections.Generic.List<string>();
            if (System.IO.File.Exists(fileName))
            {
                lines.AddRange(System.IO.File.ReadAllLines(fileName));
            }
            // Section headers match after trimming and ignoring case, so ' [general] ' matches
            // section General; the first matching header is used.
            int section = lines.FindIndex(delegate(string l) { return l.Trim().Equals("[" + sectionName + "]", StringComparison.OrdinalIgnoreCase); });
            if (section < 0)
            {
                // A missing section is appended at the end of the file, and the key is then added
                // directly after it.
                lines.Add("[" + sectionName + "]");
                section = lines.Count - 1;
            }
            int end = section + 1;
            // The section ends at the next line whose trimmed text starts with '[' or at the end
            // of the file.
            while (end < lines.Count && !lines[end].Trim().StartsWith("["))
            {
                // A key matches on the trimmed text before the first '=', ignoring case; the first
                // match is rewritten as key=value, which drops any spacing it had.
                if (lines[end].Split('=')[0].Trim().Equals(paramName, StringComparison.OrdinalIgnoreCase))
                {
                    lines[end] = paramName + "=" + value;
                    System.IO.File.WriteAllLines(fileName, lines.ToArray());
                    return true;
                }
                end++;
            }
            // With no match the key becomes the last line of the section. For example, with lines
            // [General], A=1, [Other], writing B=2 inserts it at index 2, just before [Other].
            lines.Insert(end, paramName + "=" + value);
            System.IO.File.WriteAllLines(fileName, lines.ToArray());
            // The fallback reports true; I/O exceptions from the File calls are not caught here.
            return true;
        }

        public static int GetPrivateProfileString(string sectionName, string paramName, string defaultValue, StringBuilder buf, int size, string fileName)
        {
            try
            {
                // On Windows the native function fills buf and returns the number of characters
                // copied.
                return _getPrivateProfileString(sectionName, paramName, defaultValue, buf, size, fileName);
            }
            catch (DllNotFoundException)
            {
            }
            catch (EntryPointNotFoundException)
            {
            }
            // The fallback starts from the default and replaces it with the first matching key
            // inside the section.
            string value = defaultValue;
            bool inSection = false;
            if (System.IO.File.Exists(fileName))
            {
                foreach (string line in System.IO.File.ReadAllLines(fileName))
                {
                    string l = line.Trim();
                    if (l.StartsWith("["))
                    {
                        // Every header line switches the section state, so keys after a later
                        // header are ignored unless that header names the same section again.
                        inSection = l.Equals("[" + sectionName + "]", StringComparison.OrdinalIgnoreCase);
                    }
                    else if (inSection && l.Split('=')[0].Trim().Equals(paramName, StringComparison.OrdinalIgnoreCase))
                    {
                        // The value is everything after the first '=', trimmed, so 'Port = 47808'
                        // yields '47808'.
                        value = l.Substring(l.IndexOf('=') + 1).Trim();
                        break;
                    }
                }
            }
            buf.Length = 0;
            // Mirrors a native buffer that holds a terminator: a value of size or more characters
            // is cut to size - 1. For example, 300 characters with size 255 keeps 254.
            buf.Append(value.Length < size ? value : value.Substring(0, size - 1));
            // Returns the number of characters placed in buf.
            return buf.Length;
        }
    }


    /// <summary>
    /// store/retrieve IP settings to/from INI
    /// </summary>
    [Serializable]
    public class IPSettings : JALBERIO.FxCommProBACnet.Driver.IIPSettings 
    {
        #region private fields
        private string  _IPAddress      = String.Empty;
        private string  _IPSubNet       = String.Empty;
        /// <summary>
        /// Defaults to 47808, the standard BACnet/IP UDP port.
        /// </summary>
        private Int32   _UDPPort        = 47808;
        #endregion


        public IPSettings()
        {
        }
        
        public IPSettings(string ip, string sub, Int32 port)
        {
            _UDPPort   = port;
            _IPAddress = ip;
            _IPSubNet  = sub;
        }


        #region IIPSettings members
        /// <summary>
        /// Any mode other than eLoad saves.
        /// </summary>
        public bool SerializeData(string filename, JALBERIO.FxCommProBACnet.Driver.SerializeMode mode)
        {
            bool ret=false;
            if(mode == JALBERIO.FxCommProBACnet.Driver.SerializeMode.eLoad)
            {
                ret = _loadData(filename);                
            }
            else
            {
                ret = _storeData(filename);
            }
            return ret;
        }

        public Object Clone()
        {
            // Strings are immutable, so copying the three values gives an independent copy.
            IPSettings c = new IPSettings(_IPAddress, _IPSubNet, _UDPPort);
            return c;
        }

        public String IPAddress 
        { 
            set { _IPAddress = value;   } 
            get { return _IPAddress;    } 
        }
        public String IPSubNet 
        { 
            set { _IPSubNet = value;    } 
            get { return _IPSubNet;     } 
        }
        public Int32  UDPPort  
        { 
            set { _UDPPort  = value;    } 
            get { return _UDPPort;      } 
        }
        #endregion

        #region private method
        private bool _loadData(string filename)
        {
            bool ret = true;
            StringBuilder sb = new StringBuilder(255);
            SerializeFileIni.GetPrivateProfileString("General","BACnetIPAddress","192.168.1.1",sb,255,filename);
            _IPAddress = sb.ToString();
            
            SerializeFileIni.GetPrivateProfileString("General","BACnetIPsubnet","255.255.255.0",sb,255,filename);
            _IPSubNet  = sb.ToString();
            
            SerializeFileIni.GetPrivateProfileString("General","BACnetIPport","47808",sb,255,filename);
            try
            {
                // The bare catch covers both FormatException and OverflowException, so 'abc' and
                // '99999999999' both give 47808. No range check is made, so '70000' is kept as it
                // is.
                _UDPPort   = Convert.ToInt32(sb.ToString());
            }
            catch
            {
                _UDPPort   = 47808;
            }

            // Reports success whatever was read.
            return ret;
        }

        private bool _storeData(string filename)
        {
            bool ret=true;
            // &= evaluates every write even after one fails, so all three keys are attempted and
            // the result is false if any write failed.
            ret &= SerializeFileIni.WritePrivateProfileString("General","BACnetIPAddress",_IPAddress, filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General","BACnetIPsubnet",_IPSubNet,  filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General","BACnetIPport",_UDPPort.ToString(),   filename);
            return ret;
        }
        #endregion
    }

    //----------------------------------------------------------------------
    /// <summary>
    /// store/retrieve PTP settings to/from INI
    /// </summary>
    [Serializable]
    public class PTPSettings : JALBERIO.FxCommProBACnet.Driver.IPTPSettings 
    {
        #region IPTPSettings members
        public bool SerializeData(string filename, JALBERIO.FxCommProBACnet.Driver.SerializeMode mode)
        {
            return false;
        }

        public Object Clone()
        {
            // The class holds no state, so a fresh instance is a complete copy.
            return new PTPSettings();
        }
        #endregion
    }

    //----------------------------------------------------------------------
    /// <summary>
    /// store/retrieve MSTP settings to/from INI
    /// </summary>
    [Serializable]
    public class MSTPSettings : JALBERIO.FxCommProBACnet.Driver.IMSTPSettings
    {
        #region private fields
        private int     _ComPort            = 1;
        private int     _BaudRate           = 9600;
        private int     _DataBit            = 8;
        private int     _StopBit            = 1;
        /// <summary>
        /// Not initialized, so it starts as the enum's zero value, Parity.None.
        /// </summary>
        private Parity  _Parity;
        private int     _MSTPmaxmaster      = 4;
        private int     _MSTPmaxinfoframes  = 10;
        #endregion

        #region IMSTPSettings members
        public bool SerializeData(string filename, JALBERIO.FxCommProBACnet.Driver.SerializeMode mode)
        {
            return false;
        }

        public Object Clone()
        {
            return new MSTPSettings();
        }

        public int ComPort
        {
            set { _ComPort      = value; }
            get { return _ComPort;       }
        }

        public int BaudRate
        {
            set { _BaudRate     = value; }
            get { return _BaudRate;      }
        }

        public int DataBit
        {
            set { _DataBit      = value; }
            get { return _DataBit;       }
        }

        public int StopBit
        {
            set { _StopBit      = value; }
            get { return _StopBit;       }
        }

        public Parity Parity
        {
            set { _Parity       = value; }
            get { return _Parity;        }
        }

        public int MSTPmaxmaster
        {
            set { _MSTPmaxmaster = value; }
            get { return _MSTPmaxmaster;  }
        }

        public int MSTPmaxinfoframes
        {
            set { _MSTPmaxinfoframes = value; }
            get { return _MSTPmaxinfoframes;  }
        }
        #endregion
    }

    //----------------------------------------------------------------------
    /// <summary>
    /// store/retrieve general settings to/from INI
    /// </summary>
    [Serializable]
    public class GeneralSettings : JALBERIO.FxCommProBACnet.Driver.IGeneralSettings
    {
        #region private fields
        /// <summary>
        /// Vendor id, name and description have no setters; _storeData only writes them to the
        /// file.
        /// </summary>
        private int _vendorId              = 5;
        private String _vendorName              = "JALBERIO";
        private String _description             = "JALBERIO.BACnet.Driver.BacDoc";
        
        /// <summary>
        /// Key names used in the General section of the INI file.
        /// </summary>
        private const string kBACnetTseg        = "BACnetTseg";
        private const string kBACnetTout        = "BACnetTout";
        private const string kBACnetNretry      = "BACnetNretry";

        private const string kVendorName        = "VendorName";
        private const string kVendorID          = "VendorID";
        private const string kDescription       = "Description";
        private int _ourInstance                = 3333;

        private const string kOurInstance       = "OurInstance";

        private const string kMaxTXapduLen      = "MaxTXapduLen";
        private const string kMaxRXapduLen      = "MaxRXapduLen";
        /// <summary>
        /// These values apply until _loadData runs or a setter changes them.
        /// </summary>
        private int _Nretry                     = 3;
        private int _segmentTimeout             = 2;
        private int _confirmRequestTimeout      = 4;
        private int _maxTXapduLen               = 1476;
        private int _maxRXapduLen               = 1476;

        private const string kMaxSizeALapdu     = "MaxSizeALapdu";
        private int _MaxSizeALapdu              = 8192;

        private const string kSegmentedRX       = "SegmentedRX";
        private const string kSegmentedTX       = "SegmentedTX";
        private const string kmaxpeers          = "maxpeers";
        private int _maxpeers                   = 1024;

        private const string kWindowSize        = "WindowSize";
        private int _WindowSize                 = 1;

        private const string kAcceptprivatetransfer     = "Acceptprivatetransfer";
        private int _Acceptprivatetransfer              = 50;
        private const string kUnicodeClient             = "UnicodeClient";
        #endregion

        public GeneralSettings()
        {
        }

        /// <summary>
        /// The fourth argument sets OurInstance; the other fields keep their initializer values.
        /// </summary>
        public GeneralSettings(int Nretry, int segmentTimeout, int confirmRequestTimeout, int peerInstance)
        {
            _Nretry                = Nretry;
            _segmentTimeout        = segmentTimeout;
            _confirmRequestTimeout = confirmRequestTimeout;
            _ourInstance           = peerInstance;
        }

        #region IGeneralSettings members
        public int Nretry 
        { 
            set { _Nretry = value;   } 
            get { return _Nretry;    } 
        }

        public int SegmentTimeout 
        { 
            set { _segmentTimeout = value;   } 
            get { return _segmentTimeout;    } 
        }

        public int ConfirmRequestTimeout 
        { 
            set { _confirmRequestTimeout = value;   } 
            get { return _confirmRequestTimeout;    } 
        }

        public int OurInstance 
        { 
            set { _ourInstance = value;   } 
            get { return _ourInstance;    } 
        }
        #endregion

        #region IISEttings
        /// <summary>
        /// Any mode other than eLoad saves.
        /// </summary>
        public bool SerializeData(string filename, JALBERIO.FxCommProBACnet.Driver.SerializeMode mode)
        {
            bool ret=false;
            if (mode == JALBERIO.FxCommProBACnet.Driver.SerializeMode.eLoad)
            {
                ret = _loadData(filename);
            }
            else
            {
                ret = _storeData(filename);
            }
            return ret;
        }

        public Object Clone()
        {
            // Only the four settable values are passed; the remaining fields have no setters, so
            // the clone still matches this object.
            GeneralSettings c = new GeneralSettings(_Nretry, _segmentTimeout, _confirmRequestTimeout, _ourInstance);
            return c;
        }
        #endregion
        #region private method
        /// <summary>
        /// Only timeouts, retry count and instance are read back; vendor and APDU keys are written
        /// by _storeData but never loaded.
        /// </summary>
        private bool _loadData(string filename)
        {
            bool ret = true;
            
            StringBuilder sb = new StringBuilder(255);
            // Convert.ToInt32 throws FormatException for a non-numeric value, which these catches
            // turn into the fallback value.
            try
            {
                // A missing key gives the default 4, but a non-numeric value falls back to 2. For
                // example, an absent key yields 4 and 'x' yields 2.
                SerializeFileIni.GetPrivateProfileString("General", kBACnetTseg, "4", sb, 255, filename);
                _segmentTimeout = Convert.ToInt32(sb.ToString());
            }
            catch (FormatException)
            {
                _segmentTimeout = 2;
            }
            try
            {
                // A missing key gives 15, while a non-numeric value gives 20.
                SerializeFileIni.GetPrivateProfileString("General", kBACnetTout, "15", sb, 255, filename);
                _confirmRequestTimeout = Convert.ToInt32(sb.ToString());
            }
            catch (FormatException)
            {
                _confirmRequestTimeout = 20;
            }
            try
            {
                // A missing key and a non-numeric value both give 3.
                SerializeFileIni.GetPrivateProfileString("General", kBACnetNretry, "3", sb, 255, filename);
                _Nretry = Convert.ToInt32(sb.ToString());
            }
            catch (FormatException)
            {
                _Nretry = 3;
            }
            try
            {
                // The current instance is passed as the default, so a missing key or an unparsable
                // value leaves it unchanged.
                SerializeFileIni.GetPrivateProfileString("General", kOurInstance, _ourInstance.ToString(), sb, 255, filename);
                _ourInstance = Convert.ToInt32(sb.ToString());
            }
            catch (FormatException)
            {
            }
            return ret;
        }

        private bool _storeData(string filename)
        {
            // Writes 16 keys; &= runs every write and the result is false if any write failed.
            bool ret = true;
            ret &= SerializeFileIni.WritePrivateProfileString("General", kVendorName, _vendorName, filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kVendorID, _vendorId.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kOurInstance, _ourInstance.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kDescription, _description, filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kBACnetTseg, _segmentTimeout.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kBACnetTout, _confirmRequestTimeout.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kBACnetNretry, _Nretry.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kMaxTXapduLen, _maxTXapduLen.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kMaxRXapduLen, _maxRXapduLen.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kMaxSizeALapdu, _MaxSizeALapdu.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kmaxpeers, _maxpeers.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kWindowSize, _WindowSize.ToString(), filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kAcceptprivatetransfer, _Acceptprivatetransfer.ToString(), filename);

            // The segmentation and Unicode flags are written as fixed text and have no matching
            // fields.
            ret &= SerializeFileIni.WritePrivateProfileString("General", kSegmentedRX, "Yes", filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kSegmentedTX, "Yes", filename);
            ret &= SerializeFileIni.WritePrivateProfileString("General", kUnicodeClient, "No", filename);
            return ret;
        }
        #endregion
    }

    //----------------------------------------------------------------------

    /// <summary>
    /// store/retrieve various settings to/from INI
    /// </summary>
    [Serializable]
    public class BACnetDriverSettings : JALBERIO.FxCommProBACnet.Driver.IBACnetDriverSettings
    {
        #region private fields
        private JALBERIO.FxCommProBACnet.Driver.IMSTPSettings    _MSTPSettings;
        private JALBERIO.FxCommProBACnet.Driver.IIPSettings      _IPSettings;
        private JALBERIO.FxCommProBACnet.Driver.IPTPSettings     _PTPSettings;
        private JALBERIO.FxCommProBACnet.Driver.IGeneralSettings _GeneralSettings;
        /// <summary>
        /// File name only; the constructor prefixes the application base directory.
        /// </summary>
        private String _bacdocFile = "bacdoc.ini";
        /// <summary>
        /// Matches the section name that the IP and general settings use for their keys.
        /// </summary>
        public const string SECTION  = "General";
        #endregion

        public BACnetDriverSettings()
        {
            String currentDir = System.AppDomain.CurrentDomain.BaseDirectory;
            // Plain concatenation, which relies on BaseDirectory ending with a directory
            // separator.
            _bacdocFile       = currentDir+_bacdocFile;
            // Each area starts with its own defaults until SerializeData loads the file.
            _MSTPSettings     = new MSTPSettings();  
            _IPSettings       = new IPSettings();
            _PTPSettings      = new PTPSettings();
            _GeneralSettings  = new GeneralSettings();

        }

        #region IBACnetDriverSettings
        public bool SerializeData(JALBERIO.FxCommProBACnet.Driver.SerializeMode mode)
        {
            // Uses the INI path built by the constructor.
            return SerializeData(_bacdocFile, mode);
        }

        public bool SerializeData(string filename, JALBERIO.FxCommProBACnet.Driver.SerializeMode mode)
        {
            // All areas share one file, and the IP and general areas share the General section.
            // They are handled in the order IP, MSTP, PTP, general.
            bool ret=true;
            ((JALBERIO.FxCommProBACnet.Driver.ISettings)_IPSettings).SerializeData(filename, mode);
            ((JALBERIO.FxCommProBACnet.Driver.ISettings)_MSTPSettings).SerializeData(filename, mode);
            ((JALBERIO.FxCommProBACnet.Driver.ISettings)_PTPSettings).SerializeData(filename, mode);
            ((JALBERIO.FxCommProBACnet.Driver.ISettings)_GeneralSettings).SerializeData(filename, mode);
            return ret;
        }

        public Object Clone()
        {
            // The new object gets the default path from its own constructor. Each of its areas is
            // then replaced by a clone of this object's area, so the copy shares no area object
            // with this one.
            BACnetDriverSettings bacdocClone = new BACnetDriverSettings();
            bacdocClone._GeneralSettings = (JALBERIO.FxCommProBACnet.Driver.IGeneralSettings)((System.ICloneable)_GeneralSettings).Clone();
            // The IP clone is cast to the concrete IPSettings class, so an IIPSettings object set
            // from outside must clone to that type.
            bacdocClone._IPSettings      = (IPSettings)((System.ICloneable)_IPSettings).Clone();
            bacdocClone._MSTPSettings    = (JALBERIO.FxCommProBACnet.Driver.IMSTPSettings)((System.ICloneable)_MSTPSettings).Clone();
            bacdocClone._PTPSettings     = (JALBERIO.FxCommProBACnet.Driver.IPTPSettings)((System.ICloneable)_PTPSettings).Clone();
            return bacdocClone;
        }

        public void Copy(JALBERIO.FxCommProBACnet.Driver.IBACnetDriverSettings d)
        {
            // Takes the references from d without cloning, so later changes to d's areas show up
            // here and the other way round; the file path is kept.
            _GeneralSettings = d.GeneralSettings;
            _IPSettings      = d.IPSettings;
            _MSTPSettings    = d.MSTPSettings;
            _PTPSettings     = d.PTPSettings;
        }

        public JALBERIO.FxCommProBACnet.Driver.IMSTPSettings  MSTPSettings 
        { 
            set { _MSTPSettings   = value;   } 
            get { return _MSTPSettings;      } 
        }
        public JALBERIO.FxCommProBACnet.Driver.IIPSettings    IPSettings   
        { 
            set { _IPSettings     = value;   } 
            get { return _IPSettings;        } 
        }

        public JALBERIO.FxCommProBACnet.Driver.IPTPSettings   PTPSettings  
        { 
            set { _PTPSettings     = value; } 
            get { return _PTPSettings;      } 
        }

        public JALBERIO.FxCommProBACnet.Driver.IGeneralSettings GeneralSettings 
        { 
            set { _GeneralSettings   = value; } 
            get { return _GeneralSettings;    }
        }
        #endregion
    }
}
