// Stand-in for the BacDoc BACnet stack's COM interop (JALBERIOBacDocLib): the BACnet network the driver reaches, kept in memory.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace JALBERIOBacDocLib
{
    /// <summary>
    /// The devices on the network: three FX controllers (an FX15, an FX07 and an FX VMA) and one
    /// third-party device, all on network 1000. Current can be replaced to start from a fresh network.
    /// </summary>
    public class BacDocNetwork
    {
        public const int NETWORK_NUMBER = 1000;

        private static BacDocNetwork _current = CreateDefault();
        private readonly List<BacDocDevice> _devices = new List<BacDocDevice>();

        public static BacDocNetwork Current
        {
            get { return _current; }
            set { _current = value; }
        }

        public List<BacDocDevice> Devices
        {
            get { return _devices; }
        }

        public BacDocDevice FindDevice(int instance)
        {
            return _devices.Find(delegate(BacDocDevice d) { return d.Instance == instance; });
        }

        public BacDocDevice FindDeviceByAddress(int network, int mac)
        {
            return _devices.Find(delegate(BacDocDevice d) { return d.Network == network && d.Mac == mac; });
        }

        public static BacDocNetwork CreateDefault()
        {
            BacDocNetwork network = new BacDocNetwork();
            network.Devices.Add(BacDocDevice.CreateFxController(1001, 1, "AHU-1", "FX15", 0x0401, 5));
            network.Devices.Add(BacDocDevice.CreateFxController(1002, 2, "FCU-2", "FX07", 0x0900, 2));
            network.Devices.Add(BacDocDevice.CreateThirdPartyDevice(2001, 3, "Meter-3", 99));
            network.Devices.Add(BacDocDevice.CreateVmaController(1004, 4, "VMA-4"));
            return network;
        }
    }

    /// <summary>
    /// One BACnet object: its properties as the tool shows them (numbers and enumerations as decimal
    /// text, booleans "0"/"1", bit strings "0101"), with a 16-slot priority array behind the present
    /// value of commandable objects.
    /// </summary>
    public class BacDocObject
    {
        private readonly int _type;
        private readonly int _instance;
        private readonly Dictionary<int, string> _properties = new Dictionary<int, string>();
        private readonly string[] _priorityArray;

        public BacDocObject(int type, int instance, string name, bool commandable)
        {
            _type = type;
            _instance = instance;
            _properties[BacDocDevice.OBJECT_NAME] = name;
            _properties[BacDocDevice.OBJECT_TYPE] = type.ToString(CultureInfo.InvariantCulture);
            if (commandable)
            {
                _priorityArray = new string[16];
            }
        }

        public int Type
        {
            get { return _type; }
        }

        public int Instance
        {
            get { return _instance; }
        }

        public int Identifier
        {
            get { return (_type << 22) | _instance; }
        }

        public string Name
        {
            get { return _properties[BacDocDevice.OBJECT_NAME]; }
        }

        public Dictionary<int, string> Properties
        {
            get { return _properties; }
        }

        public string[] PriorityArray
        {
            get { return _priorityArray; }
        }

        /// <summary>
        /// The present value of a commandable object is the highest priority slot in use, or the
        /// relinquish default when all are free.
        /// </summary>
        internal void UpdatePresentValue()
        {
            string value = null;
            foreach (string slot in _priorityArray)
            {
                if (slot != null)
                {
                    value = slot;
                    break;
                }
            }
            string relinquishDefault;
            if (value == null && _properties.TryGetValue(BacDocDevice.RELINQUISH_DEFAULT, out relinquishDefault))
            {
                value = relinquishDefault;
            }
            if (value != null)
            {
                _properties[BacDocDevice.PRESENT_VALUE] = value;
            }
        }
    }

    /// <summary>
    /// A device with its objects, its files (by file instance) and, for FX controllers, the vendor
    /// private transfer service (number 9000) that reads and writes custom points and moves files.
    /// </summary>
    public class BacDocDevice
    {
        public const int JOB_SERVICE = 9000;
        internal const int DEVICE_TYPE = 8;
        internal const int FILE_TYPE = 10;
        internal const int P2P_TYPE = 1023;
        internal const int BOX_FLOW_TYPE = 1000;
        internal const int CALENDAR_TYPE = 6;
        internal const int SCHEDULE_TYPE = 17;
        internal const int FILE_SIZE = 42;
        internal const int OBJECT_IDENTIFIER = 75;
        internal const int OBJECT_LIST = 76;
        internal const int OBJECT_NAME = 77;
        internal const int OBJECT_TYPE = 79;
        internal const int OUT_OF_SERVICE = 81;
        internal const int POLARITY = 84;
        internal const int PRESENT_VALUE = 85;
        internal const int PRIORITY_ARRAY = 87;
        internal const int RELINQUISH_DEFAULT = 104;
        internal const int STATE_TEXT = 110;
        internal const int SYSTEM_STATUS = 112;
        internal const int LOCAL_DATE = 56;
        internal const int LOCAL_TIME = 57;

        private const int UNKNOWN_OBJECT = 31;
        private const int UNKNOWN_PROPERTY = 32;
        private const int WRITE_ACCESS_DENIED = 40;
        private const int INVALID_ARRAY_INDEX = 42;
        /// <summary>
        /// Bytes of a file given per sequential upload reply.
        /// </summary>
        private const int UPLOAD_CHUNK = 200;

        private static readonly int[] BIT_STRINGS = new int[] { 0, 1, 35, 96, 97, 111 };
        private static readonly int[] WRITABLE = new int[] { 22, 28, 58, OBJECT_NAME, OUT_OF_SERVICE, POLARITY, PRESENT_VALUE, RELINQUISH_DEFAULT };
        private static readonly Dictionary<int, string> ABBREVIATIONS = new Dictionary<int, string>
        {
            { 0, "AI" }, { 1, "AO" }, { 2, "AV" }, { 3, "BI" }, { 4, "BO" }, { 5, "BV" }, { 6, "CAL" },
            { 8, "DE" }, { 9, "EE" }, { 10, "FI" }, { 13, "MSI" }, { 14, "MSO" }, { 15, "NC" },
            { 17, "SC" }, { 19, "MSV" }, { 20, "TR" }
        };

        private readonly int _instance;
        private readonly int _mac;
        private readonly int _network;
        private readonly int _vendorId;
        private readonly List<BacDocObject> _objects = new List<BacDocObject>();
        private readonly Dictionary<int, byte[]> _files = new Dictionary<int, byte[]>();
        private readonly Dictionary<string, byte[]> _customPoints = new Dictionary<string, byte[]>();
        private readonly Dictionary<string, string> _boxFlowItems = new Dictionary<string, string>();
        private readonly bool _fx;
        private bool _online = true;
        private int _lastReinitializeState = -1;

        public BacDocDevice(int instance, int mac, int network, int vendorId, bool fx)
        {
            _instance = instance;
            _mac = mac;
            _network = network;
            _vendorId = vendorId;
            _fx = fx;
        }

        public int Instance { get { return _instance; } }
        public int Mac { get { return _mac; } }
        public int Network { get { return _network; } }
        public int VendorId { get { return _vendorId; } }
        public bool Online { get { return _online; } set { _online = value; } }
        public List<BacDocObject> Objects { get { return _objects; } }
        public Dictionary<int, byte[]> Files { get { return _files; } }

        /// <summary>
        /// FX custom point values, keyed by object identifier and the 3-byte reference in hex.
        /// </summary>
        public Dictionary<string, byte[]> CustomPoints { get { return _customPoints; } }

        /// <summary>
        /// The state of the last ReinitializeDevice (0 cold, 1 warm, 7 activate changes), -1 before.
        /// </summary>
        public int LastReinitializeState { get { return _lastReinitializeState; } }

        public BacDocObject DeviceObject
        {
            get { return _objects[0]; }
        }

        public static BacDocDevice CreateFxController(int instance, int mac, string name, string model, int familyId, int applicationId)
        {
            BacDocDevice d = new BacDocDevice(instance, mac, BacDocNetwork.NETWORK_NUMBER, 5, true);
            BacDocObject dev = d._addDevice(name, model, "2");
            dev.Properties[9000] = familyId.ToString(CultureInfo.InvariantCulture);
            dev.Properties[9001] = "0";
            dev.Properties[9002] = applicationId.ToString(CultureInfo.InvariantCulture);
            dev.Properties[9003] = instance.ToString(CultureInfo.InvariantCulture);
            dev.Properties[9005] = "0";
            dev.Properties[9006] = "0";
            dev.Properties[9007] = "0";
            dev.Properties[12] = "1.0";

            // Analog input and output with their range (Min_Pres_Value 69, Max_Pres_Value 65).
            BacDocObject ai = d.AddObject(0, 1, "SupplyTemp", false);
            ai.Properties[PRESENT_VALUE] = "21.5";
            ai.Properties[117] = "62";
            ai.Properties[69] = "-40";
            ai.Properties[65] = "120";
            BacDocObject ao = d.AddObject(1, 1, "ValveCmd", true);
            ao.Properties[RELINQUISH_DEFAULT] = "0";
            ao.Properties[117] = "98";
            ao.Properties[69] = "0";
            ao.Properties[65] = "100";
            ao.UpdatePresentValue();
            BacDocObject av = d.AddObject(2, 1, "TempSetpoint", true);
            av.Properties[RELINQUISH_DEFAULT] = "20";
            av.Properties[117] = "62";
            av.UpdatePresentValue();
            // A binary value with its state texts (Inactive_Text 46, Active_Text 4) and the FX values
            // of its states (10003, 10004).
            BacDocObject bv = d.AddObject(5, 1, "FanEnable", true);
            bv.Properties[RELINQUISH_DEFAULT] = "0";
            bv.Properties[46] = "Off";
            bv.Properties[4] = "On";
            bv.Properties[10003] = "0";
            bv.Properties[10004] = "1";
            bv.UpdatePresentValue();
            BacDocObject msv = d.AddObject(19, 1, "HvacMode", true);
            msv.Properties[RELINQUISH_DEFAULT] = "1";
            msv.Properties[74] = "3";
            msv.Properties[STATE_TEXT] = "Auto,Heat,Cool";
            msv.UpdatePresentValue();
            // An on/off schedule (scheduler type 9102: 0 on/off, 1 on/off alternate, 0x10 weekly, 0x11 weekly
            // alternate) and an exception days calendar, each with its custom point: the reference's third
            // byte is its kind (193 on/off, 192 weekly, 194 calendar).
            BacDocObject schedule = d.AddObject(SCHEDULE_TYPE, 1, "HeatingProgram", false);
            _setProperties(schedule, new int[] { PRESENT_VALUE, 9110, 9111, 174, 9112, 9113, 9102 }, "0");
            _setProperties(schedule, new int[] { 32, 123, 38, 54 }, string.Empty);
            schedule.Properties[88] = "16";
            // Monday and Tuesday (day masks 2 and 4) 07:00 to 09:00 in standby (3); the other events are
            // free (status 255).
            d._customPoints[_customPointKey(schedule.Identifier, 0x00, 0x01, 0xC1)] =
                _records(10, new byte[] { 0, 0, 0, 0, 255, 0 }, new byte[] { 7, 0, 9, 0, 3, 2 }, new byte[] { 7, 0, 9, 0, 3, 4 });
            // A weekly schedule: groups of five events (group, hour, minute, status, day mask); group 0
            // occupied (0) Monday to Friday (2 + 4 + 8 + 16 + 32) from 07:00, unoccupied (1) from 18:00.
            BacDocObject weekly = d.AddObject(SCHEDULE_TYPE, 2, "OccupancyProgram", false);
            _setProperties(weekly, new int[] { PRESENT_VALUE, 9110, 9111, 174, 9112, 9113 }, "0");
            _setProperties(weekly, new int[] { 32, 123, 38, 54 }, string.Empty);
            weekly.Properties[88] = "16";
            weekly.Properties[9102] = "16";
            byte[] occupancy = _records(25, new byte[] { 0, 0, 0, 255, 0 }, new byte[] { 0, 7, 0, 0, 62 }, new byte[] { 0, 18, 0, 1, 62 });
            for (int i = 5; i < 25; i++)
                occupancy[i * 5] = (byte)(i / 5);
            d._customPoints[_customPointKey(weekly.Identifier, 0x00, 0x03, 0xC0)] = occupancy;
            BacDocObject calendar = d.AddObject(CALENDAR_TYPE, 1, "Holidays", false);
            calendar.Properties[PRESENT_VALUE] = "0";
            calendar.Properties[9100] = "1";
            calendar.Properties[23] = string.Empty;
            // 24 to 26 December a holiday (1); the other periods are free.
            d._customPoints[_customPointKey(calendar.Identifier, 0x00, 0x02, 0xC2)] =
                _records(25, new byte[] { 0, 0, 0, 0, 255 }, new byte[] { 12, 24, 12, 26, 1 });
            d.AddObject(FILE_TYPE, 1, "Firmware", false);
            d.AddObject(FILE_TYPE, 2, "Application", false);
            d.AddObject(FILE_TYPE, 3, "Database", false);
            d._files[1] = new byte[0];
            d._files[2] = new byte[0];
            d._files[3] = new byte[0];
            // The peer-to-peer table and its diagnostics: vendor objects (type 1023) moved as files.
            d._files[(P2P_TYPE << 22) | 1] = new byte[0];
            d._files[(P2P_TYPE << 22) | 2] = new byte[0];
            return d;
        }

        /// <summary>
        /// An FX VMA (family 0x0A01) with its Box Flow test files (vendor objects of type 1000: 0 the
        /// summary, bit 0 of byte 0 set when the test table is there, bytes 4-7 the last result's
        /// position; 1 the test table; 2 the last result) and the values of the table's items, kept as
        /// custom points of object 0xFFFFFFFF by reference (type factor 0).
        /// </summary>
        public static BacDocDevice CreateVmaController(int instance, int mac, string name)
        {
            BacDocDevice d = CreateFxController(instance, mac, name, "FX-VMA", 0x0A01, 1);
            d._files[(BOX_FLOW_TYPE << 22) | 0] = new byte[] { 1, 0, 0, 0, 0, 0, 0, 0 };
            d._files[(BOX_FLOW_TYPE << 22) | 1] = d._boxFlowTable(1, 1, new object[][] {
                new object[] { 0, 0x2001, 108, "TestEnable", new byte[] { 0x00 } },
                new object[] { 0, 0x2002, 108, "StartingMode", new byte[] { 0x01 } },
                new object[] { 0, 0x2003, 8, "StepsRequired", new byte[] { 0x00, 0x05 } },
                new object[] { 0, 0x2004, 8, "TestStrokeTime", new byte[] { 0x00, 0x5A } },
                new object[] { 0, 0x2005, 108, "TestHysteresis", new byte[] { 0x00 } },
                new object[] { 0, 0x2006, 8, "SettlingTime", new byte[] { 0x00, 0x1E } },
                new object[] { 0, 0x2007, 8, "EffStrokeTime", new byte[] { 0x00, 0x5A } },
                new object[] { 1, 0x2008, 108, "TestStatus", new byte[] { 0x00 } },
                new object[] { 1, 0x2009, 8, "ErrorSummary", new byte[] { 0x00, 0x00 } },
                new object[] { 1, 0x200A, 15, "RatedBoxFlow", new byte[] { 0x00, 0x64 } } });
            d._files[(BOX_FLOW_TYPE << 22) | 2] = new byte[0];
            return d;
        }

        public static BacDocDevice CreateThirdPartyDevice(int instance, int mac, string name, int vendorId)
        {
            BacDocDevice d = new BacDocDevice(instance, mac, BacDocNetwork.NETWORK_NUMBER, vendorId, false);
            d._addDevice(name, "EM-100", "3.1");
            BacDocObject ai = d.AddObject(0, 1, "Energy", false);
            ai.Properties[PRESENT_VALUE] = "1250";
            ai.Properties[117] = "19";
            return d;
        }

        public BacDocObject AddObject(int type, int instance, string name, bool commandable)
        {
            BacDocObject o = new BacDocObject(type, instance, name, commandable);
            o.Properties[OUT_OF_SERVICE] = "0";
            o.Properties[111] = "0000";
            o.Properties[103] = "0";
            o.Properties[36] = "0";
            o.Properties[28] = string.Empty;
            if (type <= 2)
            {
                // Analog input, output, value: COV_Increment.
                o.Properties[22] = "0.1";
            }
            if (type == FILE_TYPE)
            {
                // File_Type, the FX file flags, Modification_Date, Archive, Read_Only, File_Access_Method
                // (stream) and Record_Count.
                o.Properties[43] = name;
                _setProperties(o, new int[] { 10002, 13, 99, 141 }, "0");
                o.Properties[71] = string.Empty;
                o.Properties[41] = "1";
            }
            _objects.Add(o);
            return o;
        }

        public BacDocObject FindObject(int type, int instance)
        {
            return _objects.Find(delegate(BacDocObject o) { return o.Type == type && o.Instance == instance; });
        }

        public BacDocObject FindObjectByName(string name)
        {
            return _objects.Find(delegate(BacDocObject o) { return o.Name == name; });
        }

        public byte[] GetFile(int instance)
        {
            byte[] file;
            _files.TryGetValue(instance, out file);
            return file;
        }

        #region services

        /// <summary>
        /// A value as the stack hands it for a single read: bit strings as bool arrays, booleans as
        /// bool, identifiers as integers, lists as CRLF separated text, the rest as text.
        /// </summary>
        internal object ReadSingle(int type, int instance, int propId, int arrayIndex, out int error)
        {
            BacDocObject o = FindObject(type, instance);
            error = 0;
            if (o == null)
            {
                error = UNKNOWN_OBJECT;
                return null;
            }
            switch (propId)
            {
                case OBJECT_IDENTIFIER:
                    return o.Identifier;
                case OBJECT_LIST:
                    if (o != DeviceObject)
                    {
                        break;
                    }
                    if (arrayIndex == 0)
                    {
                        return _objects.Count;
                    }
                    if (arrayIndex > 0)
                    {
                        if (arrayIndex > _objects.Count)
                        {
                            error = INVALID_ARRAY_INDEX;
                            return null;
                        }
                        return _objects[arrayIndex - 1].Identifier;
                    }
                    List<string> ids = new List<string>();
                    foreach (BacDocObject item in _objects)
                    {
                        ids.Add(_abbreviation(item));
                    }
                    return string.Join("\r\n", ids.ToArray()) + "\r\n";
                case PRIORITY_ARRAY:
                    if (o.PriorityArray == null)
                    {
                        break;
                    }
                    return _priorityArrayText("\r\n", o) + "\r\n";
                case STATE_TEXT:
                    string states;
                    if (o.Properties.TryGetValue(STATE_TEXT, out states))
                    {
                        return states.Replace(",", "\r\n") + "\r\n";
                    }
                    break;
                case OUT_OF_SERVICE:
                case POLARITY:
                    string flag;
                    if (o.Properties.TryGetValue(propId, out flag))
                    {
                        return flag == "1";
                    }
                    break;
                case FILE_SIZE:
                    if (type == FILE_TYPE)
                    {
                        return _files[instance].Length;
                    }
                    break;
                default:
                    string text;
                    if (o.Properties.TryGetValue(propId, out text))
                    {
                        if (Array.IndexOf(BIT_STRINGS, propId) >= 0)
                        {
                            bool[] bits = new bool[text.Length];
                            for (int i = 0; i < bits.Length; i++)
                            {
                                bits[i] = text[i] == '1';
                            }
                            return bits;
                        }
                        return text;
                    }
                    break;
            }
            error = UNKNOWN_PROPERTY;
            return null;
        }

        /// <summary>
        /// A value as one line of a ReadPropertyMultiple reply: bit strings as B0101, booleans as
        /// True/False, identifiers as type abbreviation and instance (AI1), lists comma separated.
        /// </summary>
        internal string ReadMultipleText(int type, int instance, int propId, int arrayIndex, out int error)
        {
            object value = ReadSingle(type, instance, propId, arrayIndex, out error);
            if (error != 0)
            {
                return null;
            }
            BacDocObject o = FindObject(type, instance);
            switch (propId)
            {
                case OBJECT_IDENTIFIER:
                    return _abbreviation(o);
                case OBJECT_LIST:
                    if (arrayIndex < 0)
                    {
                        List<string> ids = new List<string>();
                        foreach (BacDocObject item in _objects)
                        {
                            ids.Add(item.Identifier.ToString(CultureInfo.InvariantCulture));
                        }
                        return string.Join(",", ids.ToArray());
                    }
                    break;
                case PRIORITY_ARRAY:
                    return _priorityArrayText(",", o);
                case STATE_TEXT:
                    return o.Properties[STATE_TEXT];
                case OUT_OF_SERVICE:
                    return ((bool)value) ? "True" : "False";
                case POLARITY:
                    return ((bool)value) ? "1" : "0";
            }
            if (value is bool[])
            {
                return "B" + o.Properties[propId];
            }
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// A null value relinquishes the given priority of a commandable present value.
        /// </summary>
        internal int Write(int type, int instance, int propId, int priority, object value)
        {
            BacDocObject o = FindObject(type, instance);
            if (o == null)
            {
                return UNKNOWN_OBJECT;
            }
            if (Array.IndexOf(WRITABLE, propId) < 0 || (propId == PRESENT_VALUE && o.PriorityArray == null && o.Properties[OUT_OF_SERVICE] != "1"))
            {
                return o.Properties.ContainsKey(propId) ? WRITE_ACCESS_DENIED : UNKNOWN_PROPERTY;
            }
            string text = null;
            if (value is bool)
            {
                text = ((bool)value) ? "1" : "0";
            }
            else if (value is int && type <= 2 && propId == PRESENT_VALUE)
            {
                // An analog present value (a REAL) takes an integer as the REAL's bits: the driver's invalid float.
                float real = BitConverter.ToSingle(BitConverter.GetBytes((int)value), 0);
                text = float.IsNaN(real) ? "1.#QNAN" : real.ToString(CultureInfo.InvariantCulture);
            }
            else if (value != null)
            {
                text = Convert.ToString(value, CultureInfo.InvariantCulture);
            }
            if (propId == PRESENT_VALUE && o.PriorityArray != null)
            {
                int slot = (priority >= 1 && priority <= 16) ? priority : 16;
                o.PriorityArray[slot - 1] = text;
                o.UpdatePresentValue();
            }
            else if (text != null)
            {
                o.Properties[propId] = text;
                if (propId == RELINQUISH_DEFAULT && o.PriorityArray != null)
                {
                    o.UpdatePresentValue();
                }
            }
            return 0;
        }

        internal void Reinitialize(int state)
        {
            _lastReinitializeState = state;
            DeviceObject.Properties[SYSTEM_STATUS] = "0";
            DeviceObject.Properties[9007] = "0";
        }

        internal void SetTime(DateTime now)
        {
            DeviceObject.Properties[LOCAL_DATE] = now.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
            DeviceObject.Properties[LOCAL_TIME] = now.ToString("HH:mm:ss", CultureInfo.InvariantCulture);
        }

        internal bool WriteFile(int instance, int start, byte[] data, int count)
        {
            byte[] file;
            if (!_files.TryGetValue(instance, out file))
            {
                return false;
            }
            int end = Math.Max(file.Length, start + count);
            if (end != file.Length)
            {
                Array.Resize(ref file, end);
            }
            Array.Copy(data, 0, file, start, count);
            _files[instance] = file;
            return true;
        }

        /// <summary>
        /// Answers a vendor private transfer; the reply repeats the request's invoke id and object
        /// id, with the service code plus 0x80. A third-party device answers nothing.
        /// </summary>
        internal byte[] PrivateTransfer(int serviceNumber, byte[] request)
        {
            if (!_fx || serviceNumber != JOB_SERVICE || request == null || request.Length < 6)
            {
                return null;
            }
            int objId = (request[2] << 24) | (request[3] << 16) | (request[4] << 8) | request[5];
            // A file object by its instance, any other object (the P2P tables) by its identifier.
            int fileInstance = (objId >> 22) == FILE_TYPE ? objId & 0x3FFFFF : objId;
            byte[] reply;
            switch (request[0])
            {
                case 0: // start file download: the file is emptied before its records come
                    if (!_files.ContainsKey(fileInstance))
                    {
                        return _resultReply(request, 1);
                    }
                    _files[fileInstance] = new byte[0];
                    DeviceObject.Properties[SYSTEM_STATUS] = "3";
                    return _resultReply(request, 0);
                case 1: // end file download: a new P2P table starts with fresh diagnostics
                    DeviceObject.Properties[SYSTEM_STATUS] = "0";
                    if (fileInstance == ((P2P_TYPE << 22) | 1))
                    {
                        _files[(P2P_TYPE << 22) | 2] = new byte[0];
                    }
                    return _resultReply(request, 0);
                case 2: // start file upload (the P2P diagnostics as the table's last run left them)
                    if (fileInstance == ((P2P_TYPE << 22) | 2))
                    {
                        _runP2PTable();
                    }
                    return _resultReply(request, (byte)(_files.ContainsKey(fileInstance) ? 0 : 1));
                case 3: // end file upload
                    return _resultReply(request, (byte)(_files.ContainsKey(fileInstance) ? 0 : 1));
                case 4: // write custom point data
                    {
                        int size = request[9];
                        byte[] raw = new byte[size];
                        Array.Copy(request, 10, raw, 0, size);
                        _customPoints[_customPointKey(objId, request)] = raw;
                        _boxFlowWritten(_customPointKey(objId, request), raw);
                        return _resultReply(request, 0);
                    }
                case 5: // read custom point data, or the list of references when the reference is 0
                    {
                        string key = _customPointKey(objId, request);
                        List<byte> data = new List<byte>();
                        if (request[6] == 0 && request[7] == 0 && request[8] == 0)
                        {
                            string prefix = objId.ToString("X8", CultureInfo.InvariantCulture) + ":";
                            foreach (string k in _customPoints.Keys)
                            {
                                if (k.StartsWith(prefix))
                                {
                                    string hex = k.Substring(prefix.Length);
                                    for (int i = 0; i < 3; i++)
                                    {
                                        data.Add(Convert.ToByte(hex.Substring(i * 2, 2), 16));
                                    }
                                }
                            }
                        }
                        else
                        {
                            byte[] raw;
                            if (_customPoints.TryGetValue(key, out raw))
                            {
                                data.AddRange(raw);
                            }
                        }
                        reply = new byte[10 + data.Count];
                        Array.Copy(request, reply, 9);
                        reply[0] = (byte)(request[0] | 0x80);
                        reply[9] = (byte)data.Count;
                        data.CopyTo(reply, 10);
                        _boxFlowRead(key);
                        return reply;
                    }
                case 6: // sequential download: offset, size, data
                    {
                        int offset = (request[6] << 24) | (request[7] << 16) | (request[8] << 8) | request[9];
                        int size = (request[10] << 8) | request[11];
                        byte[] chunk = new byte[size];
                        Array.Copy(request, 12, chunk, 0, size);
                        return _resultReply(request, (byte)(WriteFile(fileInstance, offset, chunk, size) ? 0 : 1));
                    }
                case 7: // sequential upload: the chunk at the offset asked, flagged when it is the last
                    {
                        int offset = (request[6] << 24) | (request[7] << 16) | (request[8] << 8) | request[9];
                        byte[] file = GetFile(fileInstance) ?? new byte[0];
                        int size = Math.Max(0, Math.Min(UPLOAD_CHUNK, file.Length - offset));
                        reply = new byte[14 + size];
                        Array.Copy(request, reply, 6);
                        reply[0] = (byte)(request[0] | 0x80);
                        reply[6] = 0;
                        reply[7] = (byte)((offset + size >= file.Length) ? 1 : 0);
                        Array.Copy(request, 6, reply, 8, 4);
                        reply[12] = (byte)(size >> 8);
                        reply[13] = (byte)size;
                        if (size > 0)
                        {
                            Array.Copy(file, offset, reply, 14, size);
                        }
                        return reply;
                    }
            }
            return null;
        }

        #endregion

        #region private

        private BacDocObject _addDevice(string name, string model, string firmware)
        {
            BacDocObject dev = AddObject(DEVICE_TYPE, _instance, name, false);
            dev.Properties[SYSTEM_STATUS] = "0";
            dev.Properties[107] = "0";
            dev.Properties[62] = "480";
            dev.Properties[70] = model;
            dev.Properties[44] = firmware;
            dev.Properties[120] = _vendorId.ToString(CultureInfo.InvariantCulture);
            dev.Properties[121] = (_vendorId == 5) ? "JALBERIO" : "Other";
            dev.Properties[97] = "0000000000001100000000000000000000000000";
            dev.Properties[LOCAL_DATE] = string.Empty;
            dev.Properties[LOCAL_TIME] = string.Empty;
            dev.Properties[58] = string.Empty;
            dev.Properties[98] = "1";
            dev.Properties[139] = "4";
            dev.Properties[96] = "1111111111111111111111000000000000000000";
            dev.Properties[167] = "0";
            dev.Properties[119] = "0";
            dev.Properties[24] = "0";
            dev.Properties[10] = "2000";
            dev.Properties[11] = "3000";
            dev.Properties[73] = "3";
            dev.Properties[64] = "127";
            dev.Properties[63] = "1";
            dev.Properties[155] = "1";
            // Device_Address_Binding and Active_COV_Subscriptions: no entries.
            dev.Properties[30] = string.Empty;
            dev.Properties[152] = string.Empty;
            return dev;
        }

        private static string _abbreviation(BacDocObject o)
        {
            string abbreviation;
            if (!ABBREVIATIONS.TryGetValue(o.Type, out abbreviation))
            {
                abbreviation = "VT";
            }
            return abbreviation + o.Instance.ToString(CultureInfo.InvariantCulture);
        }

        private static string _priorityArrayText(string separator, BacDocObject o)
        {
            string[] slots = new string[16];
            for (int i = 0; i < 16; i++)
            {
                slots[i] = o.PriorityArray[i] ?? "NULL";
            }
            return string.Join(separator, slots);
        }

        private static string _customPointKey(int objId, byte[] request)
        {
            return _customPointKey(objId, request[6], request[7], request[8]);
        }

        private static string _customPointKey(int objId, byte reference0, byte reference1, byte kind)
        {
            return objId.ToString("X8", CultureInfo.InvariantCulture) + ":" +
                   reference0.ToString("X2") + reference1.ToString("X2") + kind.ToString("X2");
        }

        private static void _setProperties(BacDocObject o, int[] propIds, string value)
        {
            foreach (int propId in propIds)
            {
                o.Properties[propId] = value;
            }
        }

        /// <summary>
        /// A custom point's raw value: the records given, then free records up to the count.
        /// </summary>
        private static byte[] _records(int count, byte[] free, params byte[][] records)
        {
            List<byte> raw = new List<byte>();
            for (int i = 0; i < count; i++)
            {
                raw.AddRange(i < records.Length ? records[i] : free);
            }
            return raw.ToArray();
        }

        /// <summary>
        /// A Box Flow test table (object count, a 20-byte object: ID, item count, mode at 18; a 24-byte
        /// item each: direction, reference at 2, type at 6, name at 8 last character first); each
        /// item's value (its last field) becomes the custom point of its reference.
        /// </summary>
        private byte[] _boxFlowTable(int id, int mode, object[][] items)
        {
            byte[] table = new byte[4 + 20 + 24 * items.Length];
            table[3] = 1;
            table[4] = (byte)(id >> 8); table[5] = (byte)id;
            table[6] = (byte)(items.Length >> 8); table[7] = (byte)items.Length;
            table[22] = (byte)(mode >> 8); table[23] = (byte)mode;
            for (int i = 0; i < items.Length; i++)
            {
                int p = 24 + 24 * i;
                int reference = (int)items[i][1], type = (int)items[i][2];
                table[p] = (byte)(int)items[i][0];
                table[p + 2] = (byte)(reference >> 8); table[p + 3] = (byte)reference;
                table[p + 6] = (byte)(type >> 8); table[p + 7] = (byte)type;
                string name = (string)items[i][3];
                for (int c = 0; c < name.Length && c < 16; c++)
                    table[p + 23 - c] = (byte)name[c];
                _customPoints[_customPointKey(-1, (byte)(reference >> 8), (byte)reference, 0)] = (byte[])items[i][4];
                _boxFlowItems[name] = _customPointKey(-1, (byte)(reference >> 8), (byte)reference, 0);
            }
            return table;
        }

        /// <summary>
        /// TestEnable written 1 while the test is idle (TestStatus 0) starts a test at state 1 (start
        /// position); TestEnable 0 stops it (TestStatus 0).
        /// </summary>
        private void _boxFlowWritten(string key, byte[] raw)
        {
            string enable, status;
            if (!_boxFlowItems.TryGetValue("TestEnable", out enable) || key != enable || !_boxFlowItems.TryGetValue("TestStatus", out status))
            {
                return;
            }
            if (raw.Length == 0 || raw[0] == 0)
            {
                _customPoints[status] = new byte[] { 0 };
            }
            else if (_customPoints[status][0] == 0)
            {
                _customPoints[status] = new byte[] { 1 };
            }
        }

        /// <summary>
        /// Each read of TestStatus during a test moves the test on: 1 start position, 3 away from it,
        /// 4 back to it (hysteresis both ways), 5 done; the end writes the result (file 2) and its
        /// position into the summary (bytes 4-7).
        /// </summary>
        private void _boxFlowRead(string key)
        {
            string status;
            if (!_boxFlowItems.TryGetValue("TestStatus", out status) || key != status)
            {
                return;
            }
            byte state = _customPoints[status][0];
            if (state != 1 && state != 3 && state != 4)
            {
                return;
            }
            bool twoWays = _boxFlowItem("TestHysteresis") != 0;
            state = (byte)(state == 1 ? 3 : state == 3 && twoWays ? 4 : 5);
            _customPoints[status] = new byte[] { state };
            if (state == 5)
            {
                _files[(BOX_FLOW_TYPE << 22) | 2] = _boxFlowResult(twoWays);
                _files[(BOX_FLOW_TYPE << 22) | 0][7] = 2;
            }
        }

        /// <summary>
        /// A test result: time stamp, test index, steps, hysteresis, starting mode, stroke time, status
        /// (1 at set point), error summary, rated flow, data size, then the samples (position %, flow),
        /// one for each step of each way from the start position; the flow follows the position.
        /// </summary>
        private byte[] _boxFlowResult(bool twoWays)
        {
            int steps = _boxFlowItem("StepsRequired");
            int samples = twoWays ? 2 * steps + 1 : steps + 1;
            float rated = _boxFlowItem("RatedBoxFlow");
            byte[] r = new byte[20 + 8 * samples];
            _putBigEndian(r, 0, BitConverter.GetBytes((int)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds));
            r[5] = (byte)steps;
            r[6] = (byte)(twoWays ? 1 : 0);
            r[7] = (byte)_boxFlowItem("StartingMode");
            _putBigEndian(r, 8, BitConverter.GetBytes((float)_boxFlowItem("TestStrokeTime")));
            r[12] = 1;
            r[13] = (byte)_boxFlowItem("ErrorSummary");
            _putBigEndian(r, 14, BitConverter.GetBytes(rated));
            r[18] = (byte)((8 * samples) >> 8);
            r[19] = (byte)(8 * samples);
            for (int i = 0; i < samples; i++)
            {
                int step = i <= steps ? i : 2 * steps - i;
                _putBigEndian(r, 20 + 8 * i, BitConverter.GetBytes(100f * step / steps));
                _putBigEndian(r, 24 + 8 * i, BitConverter.GetBytes(rated * step / steps));
            }
            return r;
        }

        /// <summary>A Box Flow item's value as an unsigned number, most significant byte first.</summary>
        private int _boxFlowItem(string name)
        {
            int value = 0;
            foreach (byte b in _customPoints[_boxFlowItems[name]])
            {
                value = value * 256 + b;
            }
            return value;
        }

        private static void _putBigEndian(byte[] target, int position, byte[] value)
        {
            if (BitConverter.IsLittleEndian)
            {
                Array.Reverse(value);
            }
            value.CopyTo(target, position);
        }

        /// <summary>
        /// One run of the P2P table (a 8-byte header, the binding count first; 32 bytes a binding: server
        /// device at 0, its object at 4, property at 8, flags at 29: 2 RPM, 4 COV, 8 push): each binding's
        /// server is asked once. The diagnostics (a 2-byte count, 10 bytes a binding: state, sub-state,
        /// last failure time (year since 2000, month, day, hour, minute, second from bit 26 down), error
        /// type and class, error code, failure count) keep the last failure of each binding; a server
        /// missing or offline is no answer, a missing object or property an error.
        /// </summary>
        private void _runP2PTable()
        {
            byte[] table = GetFile((P2P_TYPE << 22) | 1) ?? new byte[0];
            byte[] last = GetFile((P2P_TYPE << 22) | 2) ?? new byte[0];
            int count = table.Length < 8 ? 0 : (table[0] << 8) | table[1];
            byte[] diagnostics = new byte[2 + 10 * count];
            diagnostics[0] = (byte)(count >> 8);
            diagnostics[1] = (byte)count;
            if (last.Length == diagnostics.Length)
            {
                Array.Copy(last, diagnostics, last.Length);
            }
            for (int i = 0; i < count && table.Length >= 8 + 32 * (i + 1); i++)
            {
                int e = 8 + 32 * i, d = 2 + 10 * i;
                int server = ((table[e + 1] & 0x3F) << 16) | (table[e + 2] << 8) | table[e + 3];
                int objId = (table[e + 4] << 24) | (table[e + 5] << 16) | (table[e + 6] << 8) | table[e + 7];
                int propId = (table[e + 8] << 8) | table[e + 9];
                int flags = table[e + 29];
                BacDocDevice device = BacDocNetwork.Current.FindDevice(server);
                BacDocObject o = device == null ? null : device.FindObject((objId >> 22) & 0x3FF, objId & 0x3FFFFF);
                int errorInfo = 0, errorCode = 0;
                if (device == null || !device.Online)
                {
                    errorInfo = 0x40;
                }
                else if (o == null)
                {
                    errorInfo = 0x11;
                    errorCode = UNKNOWN_OBJECT;
                }
                else if (!o.Properties.ContainsKey(propId))
                {
                    errorInfo = 0x12;
                    errorCode = UNKNOWN_PROPERTY;
                }
                // Push, pull by COV, by read property multiple, by read property; offline while unanswered.
                diagnostics[d] = (byte)(errorInfo == 0x40 ? 5 : (flags & 8) != 0 ? 1 : (flags & 4) != 0 ? 2 : (flags & 2) != 0 ? 3 : 4);
                diagnostics[d + 1] = (byte)(errorInfo == 0x40 ? 1 : 0);
                if (errorInfo != 0)
                {
                    DateTime now = DateTime.Now;
                    int time = ((now.Year - 2000) << 26) | (now.Month << 22) | (now.Day << 17) | (now.Hour << 12) | (now.Minute << 6) | now.Second;
                    _putBigEndian(diagnostics, d + 2, BitConverter.GetBytes(time));
                    diagnostics[d + 6] = (byte)errorInfo;
                    diagnostics[d + 7] = (byte)errorCode;
                    int failures = ((diagnostics[d + 8] << 8) | diagnostics[d + 9]) + 1;
                    diagnostics[d + 8] = (byte)(failures >> 8);
                    diagnostics[d + 9] = (byte)failures;
                }
            }
            _files[(P2P_TYPE << 22) | 2] = diagnostics;
        }

        /// <summary>
        /// Reply of the single-result services: header, then the result byte at offset 7.
        /// </summary>
        private static byte[] _resultReply(byte[] request, byte result)
        {
            byte[] reply = new byte[10];
            Array.Copy(request, reply, 6);
            reply[0] = (byte)(request[0] | 0x80);
            reply[7] = result;
            return reply;
        }

        #endregion
    }
}
