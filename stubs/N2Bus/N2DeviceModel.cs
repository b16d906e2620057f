// Stand-in for the devices on an N2 bus: controllers that keep their points, records and clock and answer N2 frames.
using System;
using System.Collections.Generic;
using System.Text;

namespace N2Bus
{
    /// <summary>
    /// One point of a device region: its status byte (bit 1: override active, bit 6: state of a
    /// binary point), the value the application holds and the override value.
    /// </summary>
    public class N2Point
    {
        public byte Status;
        public byte[] Value;
        public byte[] OverrideValue;

        public N2Point(byte[] value)
        {
            Value = value;
        }
    }

    /// <summary>
    /// A trended variable: its name, unit, kind and samples (time stamp in seconds, value).
    /// </summary>
    public class N2Trend
    {
        public string Name;
        public string Unit;
        public bool Analog = true;
        public ushort Period = 60;
        public readonly List<KeyValuePair<uint, float>> Samples = new List<KeyValuePair<uint, float>>();

        public N2Trend(string name, string unit)
        {
            Name = name;
            Unit = unit;
        }

        /// <summary>
        /// Variable record: samples, first and last time stamp, period, kind, unit ID, unit tag
        /// (16 characters), name tag (32 characters).
        /// </summary>
        public byte[] InfoRecord()
        {
            byte[] r = new byte[64];
            N2Device.PutUInt32(r, 0, (uint)Samples.Count);
            N2Device.PutUInt32(r, 4, Samples.Count > 0 ? Samples[0].Key : 0);
            N2Device.PutUInt32(r, 8, Samples.Count > 0 ? Samples[Samples.Count - 1].Key : 0);
            r[12] = (byte)(Period >> 8);
            r[13] = (byte)Period;
            r[14] = (byte)(Analog ? 0 : 1);
            r[15] = 1;
            Encoding.ASCII.GetBytes(Unit.PadRight(16).Substring(0, 16)).CopyTo(r, 16);
            Encoding.ASCII.GetBytes(Name.PadRight(32).Substring(0, 32)).CopyTo(r, 32);
            return r;
        }

        /// <summary>
        /// The samples from start to stop: time stamp (4 bytes) and value (4 bytes, or 1 for a
        /// digital variable) each.
        /// </summary>
        public byte[] Range(uint start, uint stop)
        {
            List<byte> data = new List<byte>();
            foreach (KeyValuePair<uint, float> sample in Samples)
            {
                if (sample.Key < start || sample.Key > stop)
                    continue;
                byte[] t = new byte[4];
                N2Device.PutUInt32(t, 0, sample.Key);
                data.AddRange(t);
                if (Analog)
                    data.AddRange(N2BusModel.Float(sample.Value));
                else
                    data.Add((byte)(sample.Value != 0 ? 1 : 0));
            }
            return data.ToArray();
        }
    }

    /// <summary>
    /// One device on the bus.
    /// </summary>
    public class N2Device
    {
        public const byte STATUS_OVERRIDE = 0x02;
        public const byte STATUS_BINARY_ON = 0x40;
        public const ushort RUN_MODE_MASK = 0x0003;
        public const ushort PASS_THROUGH_ACTIVE = 0x0008;

        public byte Address;
        /// <summary>The identify answer: 0x10 for the JALBERIO vendor (FX and VMA controllers).</summary>
        public byte Model;
        public string ModelName;
        /// <summary>Status word of the status answer (run mode in bits 0-1, pass-through active 0x08, fault 0x80).</summary>
        public ushort StatusWord = 0x0003;
        public ushort DaysInService = 12;
        public DateTime? Clock;
        public readonly Dictionary<int, N2Point> Points = new Dictionary<int, N2Point>();
        /// <summary>Trend buffer: info record 0xE4FF, one variable record 0xE400 + index, the
        /// samples through file area 4 after the range is chosen (record 0xA013), cleared by 0xDA04.</summary>
        public readonly List<N2Trend> Trends = new List<N2Trend>();
        /// <summary>Sub-net of a master controller: the slaves it reaches while pass-through is on,
        /// each with its flags in the slave list (record 0xE500: bit 7 attached, bits 3-4 the
        /// connection, 1 FX direct, 2 gateway; bits 0-1 the device type, 1 FX).</summary>
        public readonly List<N2Device> SubNet = new List<N2Device>();
        public readonly Dictionary<byte, byte> SubNetFlags = new Dictionary<byte, byte>();
        public bool PassThrough
        {
            get { return (StatusWord & PASS_THROUGH_ACTIVE) != 0; }
            set { StatusWord = (ushort)(value ? StatusWord | PASS_THROUGH_ACTIVE : StatusWord & ~PASS_THROUGH_ACTIVE); }
        }
        public readonly Dictionary<int, byte[]> Records = new Dictionary<int, byte[]>();
        /// <summary>Records of the file under transfer, in the order they came.</summary>
        public readonly List<byte[]> Download = new List<byte[]>();
        public readonly Dictionary<string, byte[]> CustomRecords = new Dictionary<string, byte[]>();
        /// <summary>The sub-command of the last upload or download request.</summary>
        public int TransferFile = -1;
        /// <summary>The firmware code in flash: the records (by number) of a firmware download (download
        /// request sub-command 1); records 0xFDFF/0xFDFE erase it.</summary>
        public readonly SortedDictionary<int, byte[]> Flash = new SortedDictionary<int, byte[]>();
        /// <summary>File system (records 0xA000 + 4 * area + command): the file of each area
        /// (0 application byte code, 1 zipped files), the file coming in, the upload position.</summary>
        public readonly Dictionary<int, byte[]> Files = new Dictionary<int, byte[]>();
        private readonly Dictionary<int, byte[]> _incoming = new Dictionary<int, byte[]>();
        private readonly Dictionary<int, int> _uploadPosition = new Dictionary<int, int>();
        private readonly Dictionary<int, int> _selected = new Dictionary<int, int>();
        private byte[] _lastChunk;
        public const int FILE_CHUNK = 128;
        public const uint FILE_SYSTEM_SIZE = 0x10000;

        public N2Device(byte address, byte model, string modelName)
        {
            Address = address;
            Model = model;
            ModelName = modelName;
        }

        /// <summary>
        /// A file-system record read: 2 the area's status (file present bit, version, file count,
        /// size, application ID), 3 the list of files of the zipped area, 1 the next part of the
        /// file ([0, offset (3 bytes)] + data; the last part is flagged), 0 the same part again.
        /// The zipped area (1) is a small file system: a 12-byte header (file count at 11,
        /// application ID at 6) and a 10-byte descriptor per file (ID, size at 2, offset at 6).
        /// </summary>
        public byte[] ReadFileRecord(int area, int command, out bool last)
        {
            last = true;
            byte[] file;
            Files.TryGetValue(area, out file);
            List<int[]> files = _descriptors(area);
            if (command == 2)
            {
                byte[] status = new byte[12];
                status[0] = (byte)(file != null ? 0x01 : 0x00);
                status[1] = 1;
                status[2] = (byte)(files != null ? files.Count : (file != null ? 1 : 0));
                PutUInt32(status, 4, file != null ? (uint)file.Length : 0);
                if (files != null)
                    Array.Copy(file, 6, status, 8, 4);
                return status;
            }
            if (command == 3)
            {
                int count = files != null ? files.Count : 0;
                byte[] list = new byte[2 + 6 * count];
                list[0] = 1;
                list[1] = (byte)count;
                for (int i = 0; i < count; i++)
                {
                    list[2 + 6 * i] = (byte)files[i][0];
                    PutUInt32(list, 4 + 6 * i, (uint)files[i][1]);
                }
                return list;
            }
            if (command == 0 && _lastChunk != null)
                return _lastChunk;
            if (file == null)
                return null;
            int start = 0;
            int length = file.Length;
            int selected;
            if (files != null && _selected.TryGetValue(area, out selected))
            {
                int[] d = files.Find(f => f[0] == selected);
                if (d == null)
                    return null;
                start = d[2];
                length = d[1];
            }
            int pos;
            _uploadPosition.TryGetValue(area, out pos);
            int n = Math.Min(FILE_CHUNK, length - pos);
            byte[] chunk = new byte[4 + n];
            chunk[1] = (byte)(pos >> 16); chunk[2] = (byte)(pos >> 8); chunk[3] = (byte)pos;
            Array.Copy(file, start + pos, chunk, 4, n);
            _uploadPosition[area] = pos + n;
            last = pos + n >= length;
            _lastChunk = chunk;
            return chunk;
        }

        /// <summary>
        /// The descriptors (ID, size, offset) of the zipped area's files; null for another area.
        /// </summary>
        private List<int[]> _descriptors(int area)
        {
            byte[] file;
            if (area != 1 || !Files.TryGetValue(area, out file) || file.Length < 12)
                return null;
            List<int[]> list = new List<int[]>();
            for (int i = 0; i < file[11] && 12 + 10 * i + 10 <= file.Length; i++)
            {
                int p = 12 + 10 * i;
                list.Add(new int[] { file[p], (int)_getUInt32(file, p + 2), (int)_getUInt32(file, p + 6) });
            }
            return list;
        }

        /// <summary>Box Flow test files of a VMA: 0 the test table (test objects and their items), 1 the
        /// result of the last test.</summary>
        public readonly Dictionary<int, byte[]> BoxFlowFiles = new Dictionary<int, byte[]>();
        private int _boxFlowFile;
        private int _boxFlowPosition = -1;

        /// <summary>
        /// Box Flow records: 0xB003 the selected file's info (bit 0 of byte 0: present, size at 4),
        /// 0xB001 the next part of the file during a sequential upload ([0, offset (3 bytes)] + data;
        /// the last part is flagged).
        /// </summary>
        public byte[] ReadBoxFlowRecord(int id, out bool last)
        {
            last = true;
            byte[] file;
            BoxFlowFiles.TryGetValue(_boxFlowFile, out file);
            if (id == 0xB003)
            {
                byte[] info = new byte[8];
                info[0] = (byte)(file != null ? 0x01 : 0x00);
                PutUInt32(info, 4, file != null ? (uint)file.Length : 0);
                return info;
            }
            if (id != 0xB001 || file == null || _boxFlowPosition < 0)
                return null;
            int n = Math.Min(FILE_CHUNK, file.Length - _boxFlowPosition);
            byte[] chunk = new byte[4 + n];
            chunk[1] = (byte)(_boxFlowPosition >> 16); chunk[2] = (byte)(_boxFlowPosition >> 8); chunk[3] = (byte)_boxFlowPosition;
            Array.Copy(file, _boxFlowPosition, chunk, 4, n);
            _boxFlowPosition += n;
            last = _boxFlowPosition >= file.Length;
            return chunk;
        }

        /// <summary>
        /// 0xB002 [file, test index] selects the file; 0xB003 [2] starts, [3] ends its sequential upload.
        /// </summary>
        public bool WriteBoxFlowRecord(int id, byte[] data)
        {
            if (id == 0xB002 && data.Length >= 1)
                _boxFlowFile = data[0];
            else if (id == 0xB003 && data.Length >= 1 && (data[0] == 2 || data[0] == 3))
                _boxFlowPosition = data[0] == 2 ? 0 : -1;
            else
                return false;
            return true;
        }

        /// <summary>The record of each Box Flow test item, by name (set with the test table).</summary>
        public readonly Dictionary<string, int> BoxFlowItems = new Dictionary<string, int>();

        /// <summary>
        /// TestEnable written 1 while the test is idle (TestStatus 0) starts a test at state 1 (start
        /// position); TestEnable 0 stops it (TestStatus 0).
        /// </summary>
        public void BoxFlowRecordWritten(int id, byte[] record)
        {
            int enable, status;
            if (!BoxFlowItems.TryGetValue("TestEnable", out enable) || id != enable || !BoxFlowItems.TryGetValue("TestStatus", out status))
                return;
            if (record.Length == 0 || record[0] == 0)
                Records[status] = new byte[] { 0 };
            else if (Records[status][0] == 0)
                Records[status] = new byte[] { 1 };
        }

        /// <summary>
        /// Each read of TestStatus during a test moves the test on: 1 start position, 3 away from it,
        /// 4 back to it (hysteresis both ways), 5 done; the end writes the result (file 1).
        /// </summary>
        public void BoxFlowRecordRead(int id)
        {
            int status;
            if (!BoxFlowItems.TryGetValue("TestStatus", out status) || id != status)
                return;
            byte state = Records[status][0];
            if (state != 1 && state != 3 && state != 4)
                return;
            bool twoWays = _boxFlowItem("TestHysteresis") != 0;
            state = (byte)(state == 1 ? 3 : state == 3 && twoWays ? 4 : 5);
            Records[status] = new byte[] { state };
            if (state == 5)
                BoxFlowFiles[1] = _boxFlowResult(twoWays);
        }

        /// <summary>
        /// A test result (file 1): time stamp, test index, steps, hysteresis, starting mode, stroke time,
        /// status (1 at set point), error summary, rated flow, data size, then the samples (position %,
        /// flow), one for each step of each way from the start position; the flow follows the position.
        /// </summary>
        private byte[] _boxFlowResult(bool twoWays)
        {
            int steps = _boxFlowItem("StepsRequired");
            int samples = twoWays ? 2 * steps + 1 : steps + 1;
            float rated = _boxFlowItem("RatedBoxFlow");
            byte[] r = new byte[20 + 8 * samples];
            PutUInt32(r, 0, (uint)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds);
            r[5] = (byte)steps;
            r[6] = (byte)(twoWays ? 1 : 0);
            r[7] = (byte)_boxFlowItem("StartingMode");
            _putSingle(r, 8, _boxFlowItem("TestStrokeTime"));
            r[12] = 1;
            r[13] = (byte)_boxFlowItem("ErrorSummary");
            _putSingle(r, 14, rated);
            r[18] = (byte)((8 * samples) >> 8); r[19] = (byte)(8 * samples);
            for (int i = 0; i < samples; i++)
            {
                int step = i <= steps ? i : 2 * steps - i;
                _putSingle(r, 20 + 8 * i, 100f * step / steps);
                _putSingle(r, 24 + 8 * i, rated * step / steps);
            }
            return r;
        }

        /// <summary>A Box Flow item's record as an unsigned number, most significant byte first.</summary>
        private int _boxFlowItem(string name)
        {
            int value = 0;
            foreach (byte b in Records[BoxFlowItems[name]])
                value = value * 256 + b;
            return value;
        }

        private static void _putSingle(byte[] b, int pos, float v)
        {
            byte[] f = BitConverter.GetBytes(v);
            if (BitConverter.IsLittleEndian)
                Array.Reverse(f);
            f.CopyTo(b, pos);
        }

        /// <summary>
        /// The slave list record: slave count, count in this record, then flags and address of each.
        /// </summary>
        public byte[] SlaveList()
        {
            byte[] r = new byte[2 + 2 * SubNet.Count];
            r[0] = (byte)SubNet.Count;
            r[1] = (byte)SubNet.Count;
            for (int i = 0; i < SubNet.Count; i++)
            {
                r[2 + 2 * i] = SubNetFlags[SubNet[i].Address];
                r[3 + 2 * i] = SubNet[i].Address;
            }
            return r;
        }

        /// <summary>
        /// The slave that answers for the address through this master: pass-through on, attached or
        /// detached (a detached slave still answers; the slave list reports its attached flag clear).
        /// </summary>
        public N2Device Slave(byte address)
        {
            if (!PassThrough)
                return null;
            foreach (N2Device slave in SubNet)
                if (slave.Address == address)
                    return slave;
            return null;
        }

        /// <summary>
        /// A trend record read; null when it is none.
        /// </summary>
        public byte[] ReadTrendRecord(int id)
        {
            if (id == 0xE4FF)
                return new byte[] { (byte)Trends.Count, (byte)(Trends.Count > 0 ? 10 : 0), 90 };
            if (id >= 0xE400 && id < 0xE400 + Trends.Count)
                return Trends[id - 0xE400].InfoRecord();
            return null;
        }

        public static void PutUInt32(byte[] b, int pos, uint v)
        {
            b[pos] = (byte)(v >> 24); b[pos + 1] = (byte)(v >> 16); b[pos + 2] = (byte)(v >> 8); b[pos + 3] = (byte)v;
        }

        private static uint _getUInt32(byte[] b, int pos)
        {
            return (uint)((b[pos] << 24) | (b[pos + 1] << 16) | (b[pos + 2] << 8) | b[pos + 3]);
        }

        /// <summary>
        /// A file-system record written: 2 a file command (0 download request, 1 download complete,
        /// 2 upload request, 3 upload complete, 16 erase, 17 blank check), 3 the file to upload,
        /// 1 a part of the file coming in ([0, offset (3 bytes)] + data).
        /// </summary>
        public bool WriteFileRecord(int area, int command, byte[] data)
        {
            if (command == 1)
            {
                byte[] file;
                if (data.Length < 4 || !_incoming.TryGetValue(area, out file))
                    return false;
                int offset = (data[1] << 16) | (data[2] << 8) | data[3];
                if (file.Length < offset + data.Length - 4)
                    Array.Resize(ref file, offset + data.Length - 4);
                Array.Copy(data, 4, file, offset, data.Length - 4);
                _incoming[area] = file;
                return true;
            }
            if (command == 3 && area == 4 && data.Length >= 9)
            {
                // The trend variable and the time range of the samples to upload.
                if (data[0] >= Trends.Count)
                    return false;
                Files[4] = Trends[data[0]].Range(_getUInt32(data, 1), _getUInt32(data, 5));
                return true;
            }
            if (command == 3 && data.Length >= 1)
            {
                _selected[area] = data[0];
                return true;
            }
            if (command != 2 || data.Length < 1)
                return false;
            switch (data[0])
            {
                case 16: Files.Remove(area); return true;
                case 17: return !Files.ContainsKey(area);
                case 0: _incoming[area] = new byte[0]; return true;
                case 1:
                    byte[] received;
                    if (!_incoming.TryGetValue(area, out received))
                        return false;
                    Files[area] = received;
                    _incoming.Remove(area);
                    if (area == 0 && received.Length >= 20)
                        Records[0xFFFF] = N2BusModel.Header(received);
                    return true;
                case 2: _uploadPosition[area] = 0; _lastChunk = null; return Files.ContainsKey(area);
                case 3: return true;
            }
            return false;
        }

        public void AddPoint(int region, int point, byte[] value)
        {
            Points[region * 256 + point] = new N2Point(value);
        }

        public N2Point GetPoint(int region, int point)
        {
            N2Point p;
            Points.TryGetValue(region * 256 + point, out p);
            return p;
        }

        /// <summary>
        /// Board record: family ID at bytes 6-7, customer ID at bytes 8-9.
        /// </summary>
        public void SetIdentity(ushort familyID, ushort customerID, byte fwMajor, byte fwMinor, byte build, ushort supportedOperations)
        {
            byte[] board = new byte[14];
            Encoding.ASCII.GetBytes(ModelName.PadRight(6).Substring(0, 6)).CopyTo(board, 0);
            board[6] = (byte)(familyID >> 8);
            board[7] = (byte)familyID;
            board[8] = (byte)(customerID >> 8);
            board[9] = (byte)customerID;
            Records[0xFFFE] = board;
            Records[0xFFFD] = new byte[] { fwMajor, fwMinor };
            Records[0xFFF9] = new byte[] { build };
            Records[0xFFF7] = new byte[] { (byte)(supportedOperations >> 8), (byte)supportedOperations };
        }
    }

    /// <summary>
    /// The devices of the bus and the N2 protocol they speak: requests are '>' + address + command +
    /// payload in upper-case hex + checksum + CR, answers 'A' + data + checksum + CR or 'N' + error + CR.
    /// </summary>
    public class N2BusModel
    {
        public const byte NAK_UNDEFINED_COMMAND = 0x01;
        public const byte NAK_INVALID_CHECKSUM = 0x02;
        public const byte NAK_INVALID_DATA = 0x10;

        public readonly Dictionary<byte, N2Device> Devices = new Dictionary<byte, N2Device>();
        /// <summary>The controller the direct (">HELO") link ends at.</summary>
        public byte DirectAddress = 1;
        public readonly List<string> Requests = new List<string>();

        public N2Device Add(N2Device device)
        {
            Devices[device.Address] = device;
            return device;
        }

        /// <summary>
        /// A bus with an FX15 controller (address 1), an FX VMA (address 2) and a third-party
        /// device (address 3), each with a few points.
        /// </summary>
        public static N2BusModel CreateDefault()
        {
            N2BusModel bus = new N2BusModel();
            N2Device fx = bus.Add(new N2Device(1, 0x10, "FX15"));
            // Supported operations: file transfer 0x0010, file system 0x0020, trends 0x0040, pass-through 0x0100,
            // sequential firmware download 0x0200 (into file area 16). Firmware 3.0 (the program refuses to
            // update an FX15 below 3).
            fx.SetIdentity(0x0401, 0x0000, 3, 0, 3, 0x0370);
            // Record 0xFFFF is the header (20 bytes) of the application the controller runs: here the
            // sample application (family 0x0401, application ID 1).
            // Calibration tables kept across a firmware download: device (0xFB00) and display (0xFC00).
            fx.Records[0xFB00] = new byte[] { 0x01, 0xF4, 0x00, 0x32, 0x03, 0xE8, 0x00, 0x00 };
            fx.Records[0xFC00] = new byte[] { 0x00, 0x80, 0x00, 0x40 };
            fx.Records[0xFFFF] = new byte[] { 0x00, 0x5A, 0x00, 0x17, 0x04, 0x01, 0x00, 0x00, 0x00, 0x00, 0x00, 0x01, 0, 0, 0, 0, 0, 0, 0, 0 };
            // The application's holiday period (custom point of Data/Samples/AHUSampleN2.apd, record 0x6002):
            // begin month and day, end month and day, status (1 unoccupied).
            fx.Records[0x6002] = new byte[] { 12, 24, 1, 2, 1 };
            // Point numbers on the wire count from 0 (the .prn point address 1 is point 0).
            fx.AddPoint(1, 0, Float(21.5f));
            fx.AddPoint(1, 1, Float(18.0f));
            fx.AddPoint(2, 0, new byte[0]);
            fx.AddPoint(3, 0, Float(50.0f));
            fx.AddPoint(4, 0, new byte[0]);
            fx.AddPoint(5, 0, Float(22.0f));
            fx.AddPoint(5, 1, Float(16.0f));
            fx.AddPoint(5, 2, Float(35.0f));
            fx.AddPoint(5, 3, Float(21.0f));
            fx.AddPoint(6, 0, new byte[] { 0x05, 0x00 });
            fx.AddPoint(7, 0, new byte[] { 0x00 });
            N2Trend supply = new N2Trend("nvoSupplyTemp", "degC");
            for (uint i = 0; i < 5; i++)
                supply.Samples.Add(new KeyValuePair<uint, float>(3600 * 24 + 60 * i, 16.0f + i));
            fx.Trends.Add(supply);
            N2Device slave = new N2Device(10, 0x10, "FX15");
            slave.SetIdentity(0x0401, 0x0000, 2, 0, 3, 0x0000);
            slave.Records[0xFFFF] = (byte[])fx.Records[0xFFFF].Clone();
            slave.AddPoint(5, 0, Float(19.0f));
            fx.SubNet.Add(slave);
            fx.SubNetFlags[10] = 0x80 | (2 << 3) | 1;

            N2Device vma = bus.Add(new N2Device(2, 0x10, "FXVMA"));
            vma.SetIdentity(0x0A01, 0x0001, 1, 2, 1, 0x0000);
            vma.Records[0xFFFF] = new byte[] { 0x00, 0x20, 0x00, 0x10, 0x0A, 0x01, 0x00, 0x01, 0x00, 0x00, 0x00, 0x02, 0, 0, 0, 0, 0, 0, 0, 0 };
            // The Box Flow test table: one test object (ID 1, mode 1) whose items (direction, reference,
            // type, name) the controller keeps in records 0x2001 on.
            vma.BoxFlowFiles[0] = BoxFlowTable(1, 1, new object[][] {
                new object[] { 0, 0x2001, 108, "TestEnable", new byte[] { 0x00 } },
                new object[] { 0, 0x2002, 108, "StartingMode", new byte[] { 0x01 } },
                new object[] { 0, 0x2003, 8, "StepsRequired", new byte[] { 0x00, 0x05 } },
                new object[] { 0, 0x2004, 8, "TestStrokeTime", new byte[] { 0x00, 0x5A } },
                new object[] { 0, 0x2005, 108, "TestHysteresis", new byte[] { 0x00 } },
                new object[] { 0, 0x2006, 8, "SettlingTime", new byte[] { 0x00, 0x1E } },
                new object[] { 0, 0x2007, 8, "EffStrokeTime", new byte[] { 0x00, 0x5A } },
                new object[] { 1, 0x2008, 108, "TestStatus", new byte[] { 0x00 } },
                new object[] { 1, 0x2009, 8, "ErrorSummary", new byte[] { 0x00, 0x00 } },
                new object[] { 1, 0x200A, 15, "RatedBoxFlow", new byte[] { 0x00, 0x64 } } }, vma);
            vma.AddPoint(1, 0, Float(0.0f));
            vma.AddPoint(3, 0, Float(0.0f));

            N2Device other = bus.Add(new N2Device(3, 0x03, "VND"));
            other.AddPoint(5, 0, Float(12.0f));
            other.AddPoint(5, 1, Float(13.0f));
            other.AddPoint(4, 0, new byte[0]);
            return bus;
        }

        /// <summary>
        /// A Box Flow test table (object count, a 20-byte object: ID, item count, mode at 18; a 24-byte
        /// item each: direction, reference at 2, type at 6, name at 8 last character first) whose item
        /// values (the last field of each item) go into the records.
        /// </summary>
        public static byte[] BoxFlowTable(int id, int mode, object[][] items, N2Device device)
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
                byte[] name = Encoding.ASCII.GetBytes((string)items[i][3]);
                for (int c = 0; c < name.Length && c < 16; c++)
                    table[p + 23 - c] = name[c];
                device.Records[reference] = (byte[])items[i][4];
                device.BoxFlowItems[(string)items[i][3]] = reference;
            }
            return table;
        }

        /// <summary>IEEE single, least significant byte first, as the program writes its values.</summary>
        public static byte[] Float(float value)
        {
            byte[] b = BitConverter.GetBytes(value);
            if (!BitConverter.IsLittleEndian)
                Array.Reverse(b);
            return b;
        }

        /// <summary>
        /// Answers one request (the bytes up to and with the CR); null when no device answers.
        /// </summary>
        public byte[] Answer(byte[] request)
        {
            string text = Encoding.ASCII.GetString(request);
            lock (this)
            {
                Requests.Add(text);
                string reply = _answer(text);
                return reply == null ? null : Encoding.ASCII.GetBytes(reply);
            }
        }

        private string _answer(string req)
        {
            if (req.StartsWith("AT"))
                return req.StartsWith("ATD") ? "\r\nCONNECT 9600\r\n" : "\r\nOK\r\n";
            if (req.StartsWith(">HELO"))
                return "A00" + DirectAddress.ToString("X2") + "\r";
            if (req.StartsWith(">Bye"))
                return "A\r";
            if (req.Length < 7 || req[0] != '>' || req[req.Length - 1] != '\r')
                return null;

            int sum = 0;
            for (int i = 1; i < req.Length - 3; i++)
                sum += req[i];
            byte address;
            int checksum;
            if (!_hex(req, 1, out address) || !_hexInt(req, req.Length - 3, 2, out checksum))
                return null;
            N2Device dev;
            if (!Devices.TryGetValue(address, out dev))
            {
                foreach (N2Device master in Devices.Values)
                    if ((dev = master.Slave(address)) != null)
                        break;
                if (dev == null)
                    return null;
            }
            if ((sum & 0xFF) != checksum)
                return _nak(NAK_INVALID_CHECKSUM);

            string body = req.Substring(3, req.Length - 6);
            if (req.Length == 7 && body == "F")
                return _ack(dev.Model.ToString("X2"));
            if (body.Length < 2)
                return _nak(NAK_UNDEFINED_COMMAND);
            int cmd = Convert.ToInt32(body.Substring(0, 2), 16);
            byte[] data = _bytes(body.Substring(2));
            if (data == null)
                return _nak(NAK_INVALID_DATA);

            if (cmd == 0x00)
                return _timeSynch(dev, data);
            if (cmd == 0x09)
                return _status(dev);
            if (cmd >= 0x11 && cmd <= 0x17)
                return _readPoint(dev, cmd & 0x0F, data);
            if (cmd >= 0x21 && cmd <= 0x27)
                return _writePoint(dev, cmd & 0x0F, data);
            if (cmd == 'r' || cmd == 's')
                return _override(dev, (char)cmd, data);
            if (cmd == 0x83)
                return _uploadRecord(dev, data);
            if (cmd == 0x84 && data.Length == 0)
                return "A\r";
            if ((cmd & 0xF0) == 0x80)
            {
                dev.TransferFile = cmd & 0x0F;
                return _ack("01");
            }
            if (cmd == 0x94 && data.Length == 0)
                return _downloadComplete(dev);
            if (cmd == 0x94)
                return _downloadCustomRecord(dev, data);
            if (cmd == 0x93)
                return _downloadRecord(dev, data);
            if ((cmd & 0xF0) == 0x90)
            {
                dev.TransferFile = cmd & 0x0F;
                dev.Download.Clear();
                return (cmd & 0x0F) == 1 ? "A\r" : _ack("01");
            }
            return _nak(NAK_UNDEFINED_COMMAND);
        }

        private string _timeSynch(N2Device dev, byte[] d)
        {
            // Year (MSB first), month, day, day of week, hour, minute, second.
            if (d.Length < 8)
                return _nak(NAK_INVALID_DATA);
            dev.Clock = new DateTime(d[0] * 256 + d[1], d[2], d[3], d[5], d[6], d[7]);
            return "A\r";
        }

        private string _status(N2Device dev)
        {
            byte[] s = new byte[12];
            Encoding.ASCII.GetBytes(dev.ModelName.PadRight(8).Substring(0, 8)).CopyTo(s, 0);
            s[8] = (byte)dev.DaysInService;
            s[9] = (byte)(dev.DaysInService >> 8);
            s[10] = (byte)(dev.StatusWord >> 8);
            s[11] = (byte)dev.StatusWord;
            return _ack(_hexText(s));
        }

        private string _readPoint(N2Device dev, int region, byte[] d)
        {
            if (d.Length != 2)
                return _nak(NAK_INVALID_DATA);
            N2Point p = dev.GetPoint(region, d[0]);
            if (p == null)
                return _nak(NAK_INVALID_DATA);
            byte[] value = p.OverrideValue ?? p.Value;
            byte[] reply = new byte[1 + value.Length];
            reply[0] = p.Status;
            value.CopyTo(reply, 1);
            return _ack(_hexText(reply));
        }

        private string _writePoint(N2Device dev, int region, byte[] d)
        {
            // Regions 5 and up carry no attribute byte.
            int valueStart = region >= 5 ? 1 : 2;
            if (d.Length < valueStart + 1)
                return _nak(NAK_INVALID_DATA);
            N2Point p = dev.GetPoint(region, d[0]);
            if (p == null)
                return _nak(NAK_INVALID_DATA);
            byte[] value = new byte[d.Length - valueStart];
            Array.Copy(d, valueStart, value, 0, value.Length);
            if (region == 2 || region == 4)
                p.Status = (byte)((p.Status & ~N2Device.STATUS_BINARY_ON) | (value[0] & N2Device.STATUS_BINARY_ON));
            else
                p.Value = value;
            return "A\r";
        }

        private string _override(N2Device dev, char c, byte[] d)
        {
            if (d.Length < 2)
                return _nak(NAK_INVALID_DATA);
            N2Point p = dev.GetPoint(d[0], d[1]);
            if (p == null)
                return _nak(NAK_INVALID_DATA);
            if (c == 's')
            {
                p.OverrideValue = null;
                p.Status &= unchecked((byte)~N2Device.STATUS_OVERRIDE);
                return "A\r";
            }
            byte[] value = new byte[d.Length - 2];
            Array.Copy(d, 2, value, 0, value.Length);
            if (d[0] == 2 || d[0] == 4)
                p.Status = (byte)((p.Status & ~N2Device.STATUS_BINARY_ON) | (value.Length > 0 ? value[0] & N2Device.STATUS_BINARY_ON : 0));
            else
                p.OverrideValue = value;
            p.Status |= N2Device.STATUS_OVERRIDE;
            return "A\r";
        }

        private string _uploadRecord(N2Device dev, byte[] d)
        {
            if (d.Length != 2)
                return _nak(NAK_INVALID_DATA);
            int id = d[0] * 256 + d[1];
            byte[] record;
            bool last = true;
            if ((id & 0xFF00) == 0xA000)
                record = dev.ReadFileRecord((id & 0xFC) >> 2, id & 0x03, out last);
            else if ((id & 0xFF00) == 0xE400)
                record = dev.ReadTrendRecord(id);
            else if (id == 0xE500)
                record = dev.SlaveList();
            else if (id == 0xB001 || (id == 0xB003 && dev.BoxFlowFiles.Count > 0))
                record = dev.ReadBoxFlowRecord(id, out last);
            else
            {
                dev.Records.TryGetValue(id, out record);
                dev.BoxFlowRecordRead(id);
            }
            if (record == null)
                return _nak(NAK_INVALID_DATA);
            return _ack((last ? "01" : "00") + record.Length.ToString("X4") + (2 * record.Length).ToString("X4") + _hexText(record));
        }

        private string _downloadRecord(N2Device dev, byte[] d)
        {
            if (d.Length < 5)
                return _nak(NAK_INVALID_DATA);
            int id = d[1] * 256 + d[2];
            int n = (d[3] * 256 + d[4]) / 2;
            if (d.Length != 5 + n)
                return _nak(NAK_INVALID_DATA);
            byte[] record = new byte[n];
            Array.Copy(d, 5, record, 0, n);
            if ((id & 0xFF00) == 0xA000)
                return dev.WriteFileRecord((id & 0xFC) >> 2, id & 0x03, record) ? "A\r" : _nak(NAK_INVALID_DATA);
            if (id >= 0xB001 && id <= 0xB003 && dev.BoxFlowFiles.Count > 0)
                return dev.WriteBoxFlowRecord(id, record) ? "A\r" : _nak(NAK_INVALID_DATA);
            if (dev.TransferFile == 1 && id < 0xF000)
            {
                dev.Flash[id] = record;
                return "A\r";
            }
            if (id == 0xFDFF || id == 0xFDFE)
                dev.Flash.Clear();
            if (id == 0xDA04)
            {
                foreach (N2Trend trend in dev.Trends)
                    if (record.Length == 0 || record[0] == 0xFF || dev.Trends.IndexOf(trend) == record[0])
                        trend.Samples.Clear();
            }
            if (id == 0xFFF8 && n >= 2)
                _operationMode(dev, record[0], record[1]);
            dev.Records[id] = record;
            dev.BoxFlowRecordWritten(id, record);
            dev.Download.Add(record);
            if (id == 0x0000 && record.Length >= 20)
                dev.Records[0xFFFF] = Header(record);
            return "A\r";
        }

        private string _downloadCustomRecord(N2Device dev, byte[] d)
        {
            if (d.Length < 5)
                return _nak(NAK_INVALID_DATA);
            string id = _hexText(new byte[] { d[1], d[2], d[3] });
            byte[] record = new byte[d.Length - 5];
            Array.Copy(d, 5, record, 0, record.Length);
            dev.CustomRecords[id] = record;
            return "A\r";
        }

        private string _downloadComplete(N2Device dev)
        {
            dev.TransferFile = -1;
            return "A\r";
        }

        /// <summary>
        /// Record 0xFFF8 [address, mode]: 0 idle (application stopped), 1 normal and 5 initialize
        /// (application running), 0x10/0x11 pass-through off/on, 0x20/0x21 detach/attach the slave
        /// at the address.
        /// </summary>
        private void _operationMode(N2Device dev, byte address, byte mode)
        {
            if (mode == 0x10 || mode == 0x11)
                dev.PassThrough = mode == 0x11;
            if ((mode == 0x20 || mode == 0x21) && dev.SubNetFlags.ContainsKey(address))
                dev.SubNetFlags[address] = (byte)(mode == 0x20 ? dev.SubNetFlags[address] & 0x7F : dev.SubNetFlags[address] | 0x80);
            if (mode == 0)
                dev.StatusWord = (ushort)(dev.StatusWord & ~N2Device.RUN_MODE_MASK);
            else if (mode == 1 || mode == 5)
                dev.StatusWord = (ushort)(dev.StatusWord | N2Device.RUN_MODE_MASK);
        }

        /// <summary>
        /// The header of an application (its first 20 bytes), which record 0xFFFF reports.
        /// </summary>
        public static byte[] Header(byte[] application)
        {
            byte[] header = new byte[20];
            Array.Copy(application, header, 20);
            return header;
        }

        private static string _ack(string data)
        {
            string body = "A" + data;
            int sum = 0;
            for (int i = 1; i < body.Length; i++)
                sum += body[i];
            return body + (sum & 0xFF).ToString("X2") + "\r";
        }

        private static string _nak(byte code)
        {
            return "N" + code.ToString("X2") + "\r";
        }

        private static string _hexText(byte[] data)
        {
            StringBuilder sb = new StringBuilder();
            foreach (byte b in data)
                sb.Append(b.ToString("X2"));
            return sb.ToString();
        }

        private static bool _hex(string s, int index, out byte value)
        {
            int v;
            bool ok = _hexInt(s, index, 2, out v);
            value = (byte)v;
            return ok;
        }

        private static bool _hexInt(string s, int index, int length, out int value)
        {
            value = 0;
            if (index + length > s.Length)
                return false;
            try
            {
                value = Convert.ToInt32(s.Substring(index, length), 16);
                return true;
            }
            catch (FormatException)
            {
                return false;
            }
        }

        private static byte[] _bytes(string hex)
        {
            if (hex.Length % 2 != 0)
                return null;
            byte[] b = new byte[hex.Length / 2];
            for (int i = 0; i < b.Length; i++)
            {
                int v;
                if (!_hexInt(hex, 2 * i, 2, out v))
                    return null;
                b[i] = (byte)v;
            }
            return b;
        }
    }
}
