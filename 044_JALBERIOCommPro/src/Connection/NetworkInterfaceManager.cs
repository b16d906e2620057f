/*
 * Enumerates the machine's network interfaces for connection selection. Ethernet adapters come
 * from System.Net.NetworkInformation, and serial ports come from the Windows registry. For the
 * serial side, SCI_RegistryExplorer reads the SERIALCOMM map into HW_Info entries and the modem
 * class subkeys into Sys_Info entries. It then pairs them by COM name into SerialInterface
 * objects. RegistryExplorer supplies static helpers that create, set or open subkeys under each
 * registry hive. Both public enumerators return an empty list instead of throwing for the failures
 * they catch.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.CommPro.Connection
{
    public class NetworkInterfaceManager
    {
        /// <summary>
        /// Builds one EthernetNetworkInterface per adapter that has at least one unicast address
        /// and a non-empty physical address. Adapters without these are skipped, not reported.
        /// </summary>
        public static List<IEthernetNetworkInterface> GetInstalledEthernetNetworkInterface()
        {
            System.Net.NetworkInformation.IPGlobalProperties properties = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties();

            List<IEthernetNetworkInterface> retVal;
            try
            {
                System.Net.NetworkInformation.NetworkInterface[] networkInterfaces = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces();
                retVal = new List<IEthernetNetworkInterface>();
                foreach (System.Net.NetworkInformation.NetworkInterface nic in networkInterfaces)
                {

                    // Passed on as IpEnable, so that flag reflects whether the adapter is
                    // operationally up, not IP configuration.
                    bool oper = (nic.OperationalStatus == System.Net.NetworkInformation.OperationalStatus.Up) ? true : false;

                    System.Net.NetworkInformation.IPInterfaceProperties ipProperties = nic.GetIPProperties();
                    // The MAC text is checked for emptiness rather than null, since
                    // GetPhysicalAddress returns an object whose text is empty for adapters
                    // without a hardware address.
                    if (ipProperties.UnicastAddresses.Count > 0 &&
                        !String.IsNullOrEmpty(nic.GetPhysicalAddress().ToString()))
                    {
                        // The first IPv4 unicast address is reported, or the first address when
                        // there is none.
                        System.Net.NetworkInformation.UnicastIPAddressInformation unicast = ipProperties.UnicastAddresses[0];
                        foreach (System.Net.NetworkInformation.UnicastIPAddressInformation ua in ipProperties.UnicastAddresses)
                        {
                            if (ua.Address.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
                            {
                                unicast = ua;
                                break;
                            }
                        }
                        // The MAC text is twelve hex digits without separators, and the gateway is
                        // always empty.
                        EthernetNetworkInterface etherNetworkInterface = new EthernetNetworkInterface(
                            nic.Description,                                    // caption
                            nic.GetPhysicalAddress().ToString(),                // macAddress
                            unicast.Address.ToString(),      // ipAddress
                            (unicast.IPv4Mask != null ? unicast.IPv4Mask.ToString() : String.Empty),     // subnetAddress
                            String.Empty,                                       // gatewayAddress
                            oper);
                        // NetworkAdapterStatus is not set here and keeps its default of
                        // MediaDisconnected.
                        retVal.Add(etherNetworkInterface);
                    }
                }
            }
                // Sometime exception happen when GetAllNetworkInterfaces, return an empty retVal for this condition.
            catch (System.Net.NetworkInformation.NetworkInformationException)
            {
                // Only NetworkInformationException is turned into an empty list; other exceptions
                // reach the caller.
                retVal = new List<IEthernetNetworkInterface>();
            }

            return retVal;
        }

        /// <summary>
        /// Uses the CommPro variant of the serial list. Any exception from the registry reads gives
        /// an empty list.
        /// </summary>
        public static List<ISerialNetworkInterface> GetInstalledSerialNetworkInterface()
        {
            List<ISerialNetworkInterface> retVal;
            try
            {
                SCI_RegistryExplorer sciRegExplorer = new SCI_RegistryExplorer();
                retVal = sciRegExplorer.SerialInterfaces4CommPro;
            }
            catch (Exception)
            {
                retVal = new List<ISerialNetworkInterface>();
            }
            return retVal;
        }
    }


    #region NetworkInterfaceBase
    /// <summary>
    /// Common name and type for both Ethernet and serial interfaces. For Ethernet the name is the
    /// adapter description; for serial it is the SERIALCOMM value name.
    /// </summary>
    abstract class NetworkInterfaceBase : INetworkInterface
    {
        private eNetworkInterfaceType _type;
        private string _name = String.Empty;

        public NetworkInterfaceBase( string name, eNetworkInterfaceType t) 
        {
            _type = t;
            _name = name;
        }

        #region INetworkInterface Members

        public eNetworkInterfaceType Type
        {
            get { return _type; }
            set { _type = value; }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        #endregion
    }
    #endregion NetworkInterfaceBase
    #region EthernetNetworkInterface

    /// <summary>
    /// Fixed snapshot of one adapter taken at enumeration time; only the status can be changed
    /// afterwards.
    /// </summary>
    class EthernetNetworkInterface : NetworkInterfaceBase, IEthernetNetworkInterface
    {
        private string _macAddress = String.Empty;
        private string _ipAddress = String.Empty;
        private string _subnet = String.Empty;
        private string _gateway = String.Empty;
        private bool _ipEnable = false;
        private string _caption = String.Empty;
        private NetworkAdapterStatus _status = NetworkAdapterStatus.MediaDisconnected;

        /// <summary>
        /// c is the caption, stored as the interface Name through the base constructor.
        /// </summary>
        public EthernetNetworkInterface(string c, string mac, string ip, string subnet, string gateway, bool ipenable)
            : base(c, eNetworkInterfaceType.eEthernet) 
        {
            _macAddress = mac;
            _ipAddress = ip;
            _subnet = subnet;
            _gateway = gateway;
            _ipEnable = ipenable;
        }
        #region IEthernetNetworkInterface Members

        public string MacAddress { get { return _macAddress; } }
        public string IpAddress { get { return _ipAddress; } }
        public string SubnetAddress { get { return _subnet; } }
        public string GatewayAddress { get { return _gateway; } }
        public bool IpEnable { get { return _ipEnable; } }
        public NetworkAdapterStatus NetworkAdapterStatus
        {
            get { return _status; }
            set { _status = value; }
        }

        #endregion
    }
    #endregion EthernetNetworkInterface
    #region RegistryExplorer

    public class RegistryExplorer
    {
        #region Create sub-keys
        /// <summary>
        /// Creates a new subkey and data.
        /// </summary>
        public static bool Create_HKEY_CLASSES_ROOT_SubKey(string SubKey)
        {
            bool ret = true;
            try
            {   //HKEY_CLASSES_ROOT
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(SubKey);
            }
            catch
            {
                ret = false;
            }
            return ret;
        }//Create_HKEY_CLASSES_ROOT_SubKey

        public static bool Create_HKEY_CURRENT_USER_SubKey(string SubKey)
        {
            bool ret = true;

            try
            {   //HKEY_CURRENT_USER
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey(SubKey);
            }
            catch
            {
                ret = false;
            }
            return ret;
        }//Create_HKEY_CURRENT_USER_SubKey

        public static bool Create_HKEY_LOCAL_MACHINE_SubKey(string SubKey)
        {
            bool ret = true;

            try
            {
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey(SubKey);
            }
            catch
            {
                ret = false;
            }
            return ret;
        }//Create_HKEY_LOCAL_MACHINE_SubKey

        public static bool Create_HKEY_USERS_SubKey(string SubKey)
        {
            bool ret = true;

            try
            {   //HKEY_USERS
                Microsoft.Win32.Registry.Users.CreateSubKey(SubKey);
            }
            catch
            {
                ret = false;
            }
            return ret;
        } //Create_HKEY_USERS_SubKey

        public static bool Create_HKEY_CURRENT_CONFIG_SubKey(string SubKey)
        {
            bool ret = true;
            try
            {   //HKEY_CURRENT_CONFIG
                Microsoft.Win32.Registry.CurrentConfig.CreateSubKey(SubKey);
            }
            catch
            {
                ret = false;
            }
            return ret;
        }//Create_HKEY_CURRENT_CONFIG_SubKey
        #endregion Create sub-keys
        #region Create sub-keys & set values
        /// <summary>
        /// Same as the method above but also sets the value.
        /// </summary>
        public static bool Create_and_Set_HKEY_CLASSES_ROOT_SubKey(string SubKey, string Name, object Value)
        {
            bool ret = true;
            try
            {   //HKEY_CLASSES_ROOT
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(SubKey).SetValue(Name, Value);
            }
            catch
            {
                ret = false;
            }
            return ret;
        }//Create_and_Set_HKEY_CLASSES_ROOT_SubKey

        /// <summary>
        /// Same as the method above but also sets the value.
        /// </summary>
        public static bool Create_and_Set_HKEY_CURRENT_USER_SubKey(string SubKey, string Name, object Value)
        {
            bool ret = true;

            try
            { //HKEY_CURRENT_USER
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey(SubKey).SetValue(Name, Value);
            }
            catch
            {
                ret = false;
            }
            return ret;
        }//Create_and_Set_HKEY_CURRENT_USER_SubKey

        /// <summary>
        /// Same as the method above but also sets the value.
        /// </summary>
        public static bool Create_and_Set_HKEY_LOCAL_MACHINE_SubKey(string SubKey, string Name, object Value)
        {
            bool ret = true;

            try
            {
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey(SubKey).SetValue(Name, Value);
            }
            catch
            {
                ret = false;
            }
            return ret;
        }//Create_and_Set_HKEY_LOCAL_MACHINE_SubKey

        /// <summary>
        /// Same as the method above but also sets the value.
        /// </summary>
        public static bool Create_and_Set_HKEY_USERS_SubKey(string SubKey, string Name, object Value)
        {
            bool ret = true;

            try
            {   //HKEY_USERS
                Microsoft.Win32.Registry.Users.CreateSubKey(SubKey).SetValue(Name, Value);
            }
            catch
            {
                ret = false;
            }
            return ret;

        }//Create_and_Set_HKEY_USERS_SubKey

        /// <summary>
        /// Same as the method above but also sets the value.
        /// </summary>
        public static bool Create_and_Set_HKEY_CURRENT_CONFIG_SubKey(string SubKey, string Name, object Value)
        {
            bool ret = true;
            try
            {   //HKEY_CURRENT_CONFIG
                Microsoft.Win32.Registry.CurrentConfig.CreateSubKey(SubKey).SetValue(Name, Value);
            }
            catch
            {
                ret = false;
            }
            return ret;

        }//Create_and_Set_HKEY_CURRENT_CONFIG_SubKey
        #endregion Create sub-keys & set values
        #region open Sub-keys
        /// <summary>
        /// Opens an existing subkey.
        /// </summary>
        public static Microsoft.Win32.RegistryKey Open_HKEY_CLASSES_ROOT_SubKey(string SubKey)
        {
            // OpenSubKey opens read-only and returns null when the key does not exist, so callers
            // must check for null.
            return Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(SubKey);
        }//Open_HKEY_CLASSES_ROOT_SubKey

        public static Microsoft.Win32.RegistryKey Open_HKEY_CURRENT_USER_SubKey(string SubKey)
        {
            return Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SubKey);
        }//Open_HKEY_CURRENT_USER_SubKey

        public static Microsoft.Win32.RegistryKey Open_HKEY_LOCAL_MACHINE_SubKey(string SubKey)
        {
            return Microsoft.Win32.Registry.LocalMachine.OpenSubKey(SubKey);
        }//Open_HKEY_LOCAL_MACHINE_SubKey

        public static Microsoft.Win32.RegistryKey Open_HKEY_USERS_SubKey(string SubKey)
        {
            return Microsoft.Win32.Registry.Users.OpenSubKey(SubKey);
        }//Open_HKEY_USERS_SubKey

        public static Microsoft.Win32.RegistryKey Open_HKEY_CURRENT_CONFIG_SubKey(string SubKey)
        {
            return Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(SubKey);
        }//Open_HKEY_CURRENT_CONFIG_SubKey
        #endregion open Sub-keys
    }//Registry Explorer
    #endregion RegistryExplorer
    #region SCI_RegExplorer

    public class SCI_RegistryExplorer : RegistryExplorer
    {
        /// <summary>
        /// Value names under this key identify serial devices, and their data holds the port name
        /// matched against AttachedTo values.
        /// </summary>
        private const string HardwareSUBKEY = @"HARDWARE\DEVICEMAP\SERIALCOMM";
        private const string SoftwareSUBKEY = @"SOFTWARE\Microsoft\Ras\Tapi Devices\Unimodem";

        // New Key (C:)\registry\hklm\software\system\currentcontrolset\control\Class
        private const string SystemSUBKEY_new = @"SYSTEM\CurrentControlSet\Control\Class\{4D36E96D-E325-11CE-BFC1-08002BE10318}";

        // Old Key (C:)\registry\hklm\software\system\currentcontrolset\services\Class\Modem
        private const string SystemSUBKEY_old = @"SYSTEM\CurrentControlSet\Services\Class\Modem";
        /// <summary>
        /// Each read queries the registry again; the lists are not cached.
        /// </summary>
        public List<ISerialNetworkInterface> SerialInterfaces
        {
            get
            {
                return _CreateSerialInterfaces(_Create_HW_Info(), _Create_Sys_Info());
            }
        }

        /// <summary>
        /// Like SerialInterfaces, but drops null-modem entries and the plain port entry when an
        /// external modem is attached.
        /// </summary>
        public List<ISerialNetworkInterface> SerialInterfaces4CommPro
        {
            get
            {
                return _CreateSerialInterfaces4CommPro(_Create_HW_Info(), _Create_Sys_Info());
            }
        }

        /// <summary>
        /// Create HardwareInfo
        /// </summary>
        private List<HW_Info> _Create_HW_Info()
        {

            List<HW_Info> List_HW_Info = new List<HW_Info>();

            // Enum Values from HKLM->HardWare->DeviceMap->Serial Comm
            try
            {
                Microsoft.Win32.RegistryKey ckeySerialComm = RegistryExplorer.Open_HKEY_LOCAL_MACHINE_SubKey(HardwareSUBKEY);
                // A missing key makes Open return null, so this call throws and ends in the
                // ApplicationException below.
                string[] ckey_Values = ckeySerialComm.GetValueNames();
                for (int i = 0; i < ckey_Values.Length; i++)
                {
                    string strCOM = "";
                    // The cast throws for non-string data, which also ends in the
                    // ApplicationException below.
                    strCOM = (string)ckeySerialComm.GetValue(ckey_Values[i]);
                    List_HW_Info.Add(new HW_Info(ckey_Values[i], strCOM));
                }
            }
            catch
            {
                // Any failure is rethrown as ApplicationException whose message is the Unimodem
                // key path; the original exception is not attached.
                throw new System.ApplicationException(SCI_RegistryExplorer.SoftwareSUBKEY);
            }

            return List_HW_Info;
        }

        // Not used yet
        private List<SW_Info> _Create_SW_Info()
        {
            List<SW_Info> List_SW_Info = new List<SW_Info>();

            // Open HKLM->SoftWare->Microsoft->RAS->Device->Unimodem
            try
            {
                Microsoft.Win32.RegistryKey ckey_U = RegistryExplorer.Open_HKEY_LOCAL_MACHINE_SubKey(SCI_RegistryExplorer.SoftwareSUBKEY);

                // Enum Address Values
                string[] cKey_Value_Address = (string[])ckey_U.GetValue("Address");        // COM Name
                // Address and Friendly Name are read as parallel multi-string arrays and paired by
                // index.
                string[] cKey_Value_FriendlyName = (string[])ckey_U.GetValue("Friendly Name");  // Friendly Name

                // Add Items
                for (int i = 0; i < cKey_Value_Address.Length; i++)
                {
                    List_SW_Info.Add(new SW_Info(cKey_Value_Address[i], cKey_Value_FriendlyName[i]));
                }
            }
            catch
            {
                throw new ApplicationException(SoftwareSUBKEY);
            }

            return List_SW_Info;
        }

        /// <summary>
        /// Create SystemInfo
        /// </summary>
        private List<Sys_Info> _Create_Sys_Info()
        {
            string attachedPort = "";
            List<Sys_Info> List_SYS_Info = new List<Sys_Info>();
            try
            {
                Microsoft.Win32.RegistryKey LMSybSskey_e = RegistryExplorer.Open_HKEY_LOCAL_MACHINE_SubKey(SystemSUBKEY_new);

                // Each modem class subkey becomes one Sys_Info entry when its values can be read.
                for(int i = 0; i<LMSybSskey_e.SubKeyCount; i++)
                {
                    Microsoft.Win32.RegistryKey k = LMSybSskey_e.OpenSubKey(LMSybSskey_e.GetSubKeyNames()[i]);

                    // AttachedTo may be stored as a single string or as a multi-string; for the
                    // latter only the first entry is used. A subkey without AttachedTo is
                    // attached to no port.
                    attachedPort = "";
                    object attachedTo = k.GetValue("AttachedTo");
                    if (attachedTo is string)
                        attachedPort = (string)attachedTo;
                    else if (attachedTo is string[])
                        attachedPort = ((string[])attachedTo)[0];

                    try
                    {
                        // DeviceType is the first byte of a binary value written as decimal text,
                        // e.g. byte 2 gives "2". A missing or non-binary DeviceType, or a
                        // non-string text value, throws inside this block, and that subkey is
                        // skipped silently.
                        List_SYS_Info.Add(new Sys_Info(attachedPort,
                            ((byte[])k.GetValue("DeviceType"))[0].ToString(),
                            (string)k.GetValue("DriverDesc"),
                            (string)k.GetValue("DriverVersion"),
                            (string)k.GetValue("FriendlyName"),
                            (string)k.GetValue("Manufacturer"),
                            (string)k.GetValue("Model"),
                            (string)k.GetValue("ProviderName")));
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures outside the per-subkey block, such as a missing class key, are rethrown
                // with the original exception attached as inner exception.
                throw new ApplicationException(SoftwareSUBKEY, ex);
            }

            return List_SYS_Info;
        }

        /// <summary>
        /// Overloaded construction for Interfaces from HW-Info and SystemInfo OBJECTS
        /// </summary>
        private List<ISerialNetworkInterface> _CreateSerialInterfaces(List<HW_Info> hwList, List<Sys_Info> sysList)
        {
            SerialInterface serialInterface = null;
            List<ISerialNetworkInterface> SerialInterfaceList = new List<ISerialNetworkInterface>();

            // Each port gets one plain RS232 entry, plus one more entry per Sys_Info attached to
            // the same COM name, each carrying that device's info. Example: COM3 with one attached
            // modem yields two entries. COM names are compared with case-sensitive ordinal
            // equality.
            foreach (HW_Info hw_item in hwList)
            {
                serialInterface = new SerialInterface(hw_item);

                if (serialInterface.IsPhysicalSCI)
                {
                    SerialInterfaceList.Add(serialInterface);
                }

                foreach (Sys_Info sys_item in sysList)
                {
                    if (serialInterface.COM == sys_item.COMisAttachedTo)
                    {
                        // A fresh object is made per attached device so the plain entry already
                        // added keeps its RS232 state.
                        serialInterface = new SerialInterface(hw_item);
                        serialInterface.SetModemInfo(sys_item);
                        SerialInterfaceList.Add(serialInterface);
                    }
                }
            }
            return SerialInterfaceList;
        }

        /// <summary>
        /// Overloaded construction for Interfaces from HW-Info and SystemInfo OBJECTS
        /// </summary>
        private List<ISerialNetworkInterface> _CreateSerialInterfaces4CommPro(List<HW_Info> hwList, List<Sys_Info> sysList)
        {
            SerialInterface serialInterface = null;
            List<ISerialNetworkInterface> SerialInterfaceList = new List<ISerialNetworkInterface>();

            foreach (HW_Info hw_item in hwList)
            {
                serialInterface = new SerialInterface(hw_item);

                if (serialInterface.IsPhysicalSCI)
                {
                    SerialInterfaceList.Add(serialInterface);
                }

                foreach (Sys_Info sys_item in sysList)
                {
                    if (serialInterface.COM == sys_item.COMisAttachedTo)
                    {
                        // Remove acts on whatever entry serialInterface refers to at this point.
                        // On the first match for a port that is the plain RS232 entry; on later
                        // matches it is the entry made for the previous match.
                        if (sys_item.DeviceType == "2")
                        {
                            // Test tool cannot connect to modem device:
                            // A virtual serial port that is created from bluetooth or USB wireless modem;
                            // Input device attached as serial port, like mouse;
                            // Hardwire connection to USB-Serial converter.
                            SerialInterfaceList.Remove(serialInterface);
                        }
                        serialInterface = new SerialInterface(hw_item);

                        serialInterface.SetModemInfo(sys_item);
                        // Example: COM1 with a type "2" device ends with only the modem entry.
                        // With type "0" it keeps only the plain entry. With type "1" it keeps
                        // both.
                        if (!serialInterface.IsNullModem)
                        {
                            SerialInterfaceList.Add(serialInterface);
                        }
                    }
                }
            }
            return SerialInterfaceList;
        }

    }
    #endregion SCI_RegExplorer
    #region SerialInterface
    /// <summary>
    /// Starts as a physical port described as "RS232"; SetModemInfo turns it into an
    /// attached-device entry.
    /// </summary>
    class SerialInterface : NetworkInterfaceBase, ISerialNetworkInterface
    {
        private const string DEVICE_KEYWORD = "Device";
        private const string SERIAL_KEYWORD = "Serial";

        private bool        _isModem = false;
        private bool        _isNullModem = false;
        private bool        _isPhysicalSCI = false;
        private string      _com = String.Empty;
        private string      _description = String.Empty;

        public SerialInterface(HW_Info HWinfo)
            : base(HWinfo.KeyName, eNetworkInterfaceType.eSerial)
     
        {
            _isPhysicalSCI = true;
            _isModem = _isNullModem = false;
            _com = HWinfo.COM;
            _description = "RS232";
        }

        public void SetModemInfo(Sys_Info SysInfo)
        {
            // FriendlyName may be null when the registry value was absent.
            _description = SysInfo.FriendlyName;
            _isPhysicalSCI = false;
            switch (SysInfo.DeviceType)
            {
                // A Null Modem devce type = 0
                case "0":
                    _isModem = false;
                    _isNullModem = true;
                    break;

                // Bluetooth modem devce type =1
                case "1":
                    _isModem = true;
                    _isNullModem = false;
                    break;

                // An external modem devce type = 2
                case "2":
                    _isModem = true;
                    _isNullModem = false;
                    break;
                // Device types other than "0", "1" and "2" leave both modem flags false, as set in
                // the constructor.
                default:
                    break;
            }
        }

        #region ISerialNetworkInterface Members

        public bool IsPhysicalSCI{ get { return _isPhysicalSCI; } }

        public bool IsModem { get { return _isModem; } }

        public bool IsNullModem { get { return _isNullModem; } }

        public string COM { get { return _com; } }

        public string Description { get { return _description; } }

        #endregion
    }

    /// <summary>
    /// One SERIALCOMM value: the value name and the port name it holds.
    /// </summary>
    class HW_Info
    {
        private string _name;
        private string _com;

        public HW_Info(String name, String com)
        {
            _name = name;
            _com = com;
        }

        public string KeyName { get { return _name; } }
        public string COM { get { return _com; } }
    }

    /// <summary>
    /// The values read from one modem class subkey; COMisAttachedTo is empty when the subkey had no
    /// AttachedTo.
    /// </summary>
    class Sys_Info
    {
        private string _attachedTo;
        private string _deviceType;
        private string _driverDesc;
        private string _driverVersion;
        private string _friendlyName;
        private string _manifacturer;
        private string _model;
        private string _providerName;

        public Sys_Info(string attachedTo, string deviceType, string driverDesc, string driverVersion, string friendlyName, 
                        string manifacturer, string model, string providerName)
        {
            _attachedTo = attachedTo;
            _deviceType = deviceType;
            _driverDesc = driverDesc;
            _driverVersion = driverVersion;
            _friendlyName = friendlyName;
            _manifacturer = manifacturer;
            _model = model;
            _providerName = providerName;
        }

        public string COMisAttachedTo { get { return _attachedTo; } }
        public string DeviceType { get { return _deviceType; } }
        public string DriverDescription { get { return _driverDesc; } }
        public string DriverVersion { get { return _driverVersion; } }
        public string FriendlyName { get { return _friendlyName; } }
        public string Manifacturer { get { return _manifacturer; } }
        public string Model { get { return _model; } }
        public string ProviderName { get { return _providerName; } }
    }

    /// <summary>
    /// One pair from the parallel Unimodem Address and Friendly Name arrays.
    /// </summary>
    class SW_Info
    {
        private string _com;
        private string _name;

        public SW_Info(string com, string name)
        {
            _com = com;
            _name = name;
        }

        public string COM{ get { return _com; }}
        public string ModemName{ get { return _name; }}
    }

    #endregion SerialInterface
}
