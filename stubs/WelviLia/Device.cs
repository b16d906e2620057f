// Stand-in for the LOOM object server interop (WelviLia): a device of a project, its NVs and CPs, its file
// transfer and the network-management messages it answers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace WelviLia
{
    public class BelraVexDevice
    {
        internal readonly BelraVexProject Project;
        readonly int _id;
        readonly string _neuronId;

        internal BelraVexDevice(BelraVexProject project, int id, string neuronId) { Project = project; _id = id; _neuronId = neuronId; }

        internal T Wire<T>(Func<WireDevice, T> read)
        {
            return BelraVexNetwork.Use(m => { WireDevice w = m.Find(_neuronId); if (w == null) throw new InvalidOperationException("Device " + _neuronId + " does not answer"); return read(w); }, false);
        }

        internal void ChangeWire(Action<WireDevice> change)
        {
            BelraVexNetwork.Change(m => { WireDevice w = m.Find(_neuronId); if (w == null) throw new InvalidOperationException("Device " + _neuronId + " does not answer"); change(w); });
        }

        DevRef reference(NetModel m) { bool d; return Project.Data(m).Find(_id, out d); }

        public int id { get { return _id; } }
        public string neuronId { get { return _neuronId; } }
        public string Name
        {
            get { return BelraVexNetwork.Use(m => reference(m).Name, false); }
            set { BelraVexNetwork.Change(m => reference(m).Name = value); }
        }
        public bool discovered { get { return BelraVexNetwork.Use(m => { bool d; Project.Data(m).Find(_id, out d); return d; }, false); } }
        public string locationHexa { get { return Wire(w => { var sb = new StringBuilder(); foreach (byte b in Encoding.ASCII.GetBytes(w.Location.PadRight(6, '\0').Substring(0, 6))) sb.Append(b.ToString("x2")); return sb.ToString(); }); } }
        public int subnetId { get { return Wire(w => w.Subnet); } }
        public int nodeId { get { return Wire(w => w.Node); } }
        public string programIdFromNetwork { get { return Wire(w => w.ProgramId); } }
        public string programId { get { return Wire(w => w.ProgramId); } }
        public string manufacturer { get { return Wire(w => w.Manufacturer); } }
        public string category { get { return Wire(w => w.DeviceClass); } }
        public string description { get { return Wire(w => w.Description); } }
        public string deviceClass { get { return Wire(w => w.DeviceClass); } }
        public string deviceSubClass { get { return ""; } }
        public int modelType { get { return 0; } }
        public string deviceModel { get { return Wire(w => w.DeviceModel); } }
        public bool isHost { get { return false; } }
        public string programFile { get; set; }

        public void Wink() { ChangeWire(w => w.Winks++); }
        public void Reset() { ChangeWire(w => { w.Resets++; w.State = (byte)(w.State & ~0x08); }); }

        public BelraVexNetworkVariables networkVariables { get { return new BelraVexNetworkVariables(this, Wire(w => w.Nvs.ConvertAll(n => n.Index))); } }
        public BelraVexInterfaces interfaces { get { return new BelraVexInterfaces(this); } }
        public BelraVexFTP ftp { get { return new BelraVexFTP(this); } }

        /// <summary>Downloads the firmware image named by programFile; the end comes as EndAsyncDownload.</summary>
        public void AsyncDownloadProgram(bool refuseDifferentPID)
        {
            string file = programFile;
            BelraVexObjectsServerClass server = Project.Server;
            int projectId = Project.id;
            server.Later(delegate
            {
                bool ok = file != null && File.Exists(file) && new FileInfo(file).Length > 0;
                if (ok)
                {
                    for (int p = 25; p <= 100; p += 25) server.RaiseFileTransfer(projectId, _id, p);
                    ChangeWire(w => { w.Firmware = Path.GetFileName(file); w.Resets++; });
                }
                server.RaiseEndDownload(projectId, _id, ok ? eBelraVexResultAsyncDownload.kBelraVexResultAsyncDownloadSuccess : eBelraVexResultAsyncDownload.kBelraVexResultAsyncDownloadError);
            });
        }
    }

    public class BelraVexInterfaces
    {
        BelraVexDevice _dev;
        internal BelraVexInterfaces(BelraVexDevice dev) { _dev = dev; }
        public int count { get { return 1; } }
        public BelraVexInterface this[int index] { get { return new BelraVexInterface(_dev); } }
    }

    public class BelraVexInterface
    {
        BelraVexDevice _dev;
        internal BelraVexInterface(BelraVexDevice dev) { _dev = dev; }
        /// <summary>Every CP of the device's interface.</summary>
        public BelraVexConfigurations ALLconfigurations
        {
            get
            {
                List<BelraVexConfiguration> all = new List<BelraVexConfiguration>();
                foreach (BelraVexNetworkVariable nv in _dev.networkVariables.All()) all.AddRange(nv.configurations.All());
                return new BelraVexConfigurations(all);
            }
        }
    }

    public class BelraVexNetworkVariables
    {
        BelraVexDevice _dev; List<int> _indexes;
        internal BelraVexNetworkVariables(BelraVexDevice dev, List<int> indexes) { _dev = dev; _indexes = indexes; }
        public int count { get { return _indexes.Count; } }
        public BelraVexNetworkVariable this[int index] { get { return new BelraVexNetworkVariable(_dev, _indexes[index - 1]); } }
        internal List<BelraVexNetworkVariable> All() { return _indexes.ConvertAll(i => new BelraVexNetworkVariable(_dev, i)); }
    }

    public class BelraVexNetworkVariable
    {
        BelraVexDevice _dev; int _index;
        internal BelraVexNetworkVariable(BelraVexDevice dev, int index) { _dev = dev; _index = index; }
        NvData nv(WireDevice w) { return w.Nvs.Find(n => n.Index == _index); }

        public int id { get { return _dev.id * 1000 + 1 + _index; } }
        public eBelraVexClasses classId { get { return eBelraVexClasses.eNetworkVariable; } }
        public int lonIndex { get { return _index; } }
        public string Name { get { return _dev.Wire(w => nv(w).Name); } }
        public eBelraVexNvDirection direction { get { return _dev.Wire(w => nv(w).Out ? eBelraVexNvDirection.eNVdirOut : eBelraVexNvDirection.eNVdirIn); } }
        public bool isConfiguration { get { return _dev.Wire(w => nv(w).Name.StartsWith("nci")); } }
        public string selfDoc { get { return _dev.Wire(w => nv(w).SelfDoc); } }
        public int typeIndex { get { return _dev.Wire(w => nv(w).TypeIndex); } }
        public int length { get { return _dev.Wire(w => nv(w).Length); } }
        public object rawNetworkValue
        {
            get { return _dev.Wire(w => { NvData n = nv(w); byte[] v = new byte[n.Length]; if (n.Value != null) Array.Copy(n.Value, v, Math.Min(v.Length, n.Value.Length)); return v; }); }
            set { byte[] v = (byte[])value; _dev.ChangeWire(w => { NvData n = nv(w); if (v.Length != n.Length) throw new ArgumentException("Bad NV length"); n.Value = v; }); }
        }
        public BelraVexConfigurations configurations
        {
            get { return new BelraVexConfigurations(_dev.Wire(w => nv(w).Cps.ConvertAll(c => new BelraVexConfiguration(_dev, _index, c.Index)))); }
        }
    }

    public interface _BelraVexConfigurations
    {
        int count { get; }
        BelraVexConfiguration get_item(int index);
    }

    public class BelraVexConfigurations : _BelraVexConfigurations
    {
        List<BelraVexConfiguration> _items;
        internal BelraVexConfigurations(List<BelraVexConfiguration> items) { _items = items; }
        public int count { get { return _items.Count; } }
        public BelraVexConfiguration this[int index] { get { return _items[index - 1]; } }
        public BelraVexConfiguration get_item(int index) { return _items[index - 1]; }
        internal List<BelraVexConfiguration> All() { return _items; }
    }

    public class BelraVexConfiguration
    {
        BelraVexDevice _dev; int _nv, _index;
        internal BelraVexConfiguration(BelraVexDevice dev, int nv, int index) { _dev = dev; _nv = nv; _index = index; }
        CpData cp(WireDevice w) { return w.Nvs.Find(n => n.Index == _nv).Cps.Find(c => c.Index == _index); }

        public int id { get { return _dev.id * 1000 + 500 + _nv * 10 + _index; } }
        public eBelraVexClasses classId { get { return eBelraVexClasses.eConfiguration; } }
        public string Name { get { return _dev.Wire(w => cp(w).Name); } }
        public int typeIndex { get { return _dev.Wire(w => cp(w).TypeIndex); } }
        public int typeScope { get { return 0; } }
        public int lengthValue { get { return _dev.Wire(w => cp(w).Length); } }
        public object rawNetworkValue
        {
            get { return _dev.Wire(w => { CpData c = cp(w); byte[] v = new byte[c.Length]; if (c.Value != null) Array.Copy(c.Value, v, Math.Min(v.Length, c.Value.Length)); return v; }); }
            set { byte[] v = (byte[])value; _dev.ChangeWire(w => { CpData c = cp(w); if (v.Length != c.Length) throw new ArgumentException("Bad CP length"); c.Value = v; }); }
        }
    }

    /// <summary>Network-management messages to one node, answered by the node of the model.</summary>
    public class BelraVexDirectMessaging
    {
        BelraVexProject _proj;
        string _neuronId;
        internal BelraVexDirectMessaging(BelraVexProject proj) { _proj = proj; }
        public int transmitTimer { get; set; }
        public void SetAsNeuronId(string neuronId) { _neuronId = neuronId; }

        public eBelraVexDrvErr SendMessageAndWait(bool toRouterFar, eBelraVexLontalkService service, int code, object reqData,
            ref int rCode, ref int rLength, ref object rData)
        {
            byte[] req = reqData as byte[] ?? new byte[0];
            int replyCode = 0;
            byte[] reply = null;
            bool answered = BelraVexNetwork.Use(m =>
            {
                WireDevice w = _neuronId == null ? null : m.Find(_neuronId);
                if (w == null || w.Interface != _proj.Data(m).Interface) return false;
                switch (code)
                {
                    case 0x51: // query status: node state in byte 11
                        reply = new byte[15]; reply[11] = w.State; reply[12] = 1; reply[13] = 0x10;
                        break;
                    case 0x6C: // set node mode
                        if (req[0] == 0) w.State = (byte)(w.State | 0x08);
                        else if (req[0] == 1) w.State = (byte)(w.State & ~0x08);
                        else if (req[0] == 3 && req.Length > 1) w.State = req[1]; // change state: 2, 3, 4, 6 (hard offline)
                        reply = new byte[0];
                        break;
                    case 0x6D: // read memory: mode, address, count
                        reply = new byte[req[3]];
                        for (int i = 0; i < reply.Length; i++) reply[i] = w.ReadByte(req[1] * 256 + req[2] + i);
                        break;
                    case 0x6E: // write memory: mode, address, count, form, data
                        for (int i = 0; i < req[3]; i++) w.WriteByte(req[1] * 256 + req[2] + i, req[5 + i]);
                        reply = new byte[0];
                        break;
                    case 0x6F: // checksum recalculate
                    case 0x6B: // update NV config
                        reply = new byte[0];
                        break;
                    case 0x70: // wink
                        w.Winks++; reply = new byte[0];
                        break;
                    default:
                        return false;
                }
                replyCode = 0x20 | (code & 0x1F);
                return true;
            }, true);
            if (!answered) return eBelraVexDrvErr.kBelraVexDrvErrTimeout;
            if (service == eBelraVexLontalkService.kBelraVexLontalkServiceAcked || service == eBelraVexLontalkService.kBelraVexLontalkServiceRequest)
            {
                rCode = replyCode;
                rLength = reply.Length;
                rData = reply;
            }
            return eBelraVexDrvErr.kBelraVexDrvErrNone;
        }
    }

    /// <summary>File transfer with the node: its file directory, random and sequential reads and writes.</summary>
    public class BelraVexFTP
    {
        BelraVexDevice _dev;
        int _openIndex = -1;
        bool _writable;
        internal BelraVexFTP(BelraVexDevice dev) { _dev = dev; }

        public int numberOfFiles { get { return _dev.Wire(w => w.Files.Count); } }

        public void FileInfos(int index, ref int fileType, ref int fileSize, ref string startAddrHexa, ref string nameHexa)
        {
            FileData f = _dev.Wire(w => w.Files[index]);
            fileType = f.Id; fileSize = f.Size;
            startAddrHexa = "0000"; nameHexa = f.Id.ToString("X4");
        }

        public void RandomOpen(int index, eBelraVexFileRandomAccess access)
        {
            if (index < 0 || index >= numberOfFiles) throw new ArgumentOutOfRangeException("index");
            _openIndex = index;
            _writable = access == eBelraVexFileRandomAccess.kBelraVexFileRandomAccessReadAndWrite;
        }

        public void RandomClose(bool cancelChanges) { _openIndex = -1; }

        public void AsyncRandomWriteFromData(int offset, int length, object data)
        {
            if (_openIndex < 0 || !_writable) throw new InvalidOperationException("File not open for writing");
            write(_openIndex, offset, (byte[])data, length, false);
        }

        public void AsyncSequentialWriteFromData(int index, ref object data)
        {
            byte[] buffer = (byte[])data;
            write(index, 0, buffer, buffer.Length, true);
        }

        public void AsyncRandomReadToData(int offset, int length)
        {
            if (_openIndex < 0) throw new InvalidOperationException("File not open");
            int index = _openIndex;
            BelraVexObjectsServerClass server = _dev.Project.Server;
            int projectId = _dev.Project.id;
            server.Later(delegate
            {
                byte[] read = _dev.Wire(w =>
                {
                    byte[] all = w.Files[index].Bytes;
                    if (offset < 0 || offset + length > all.Length) return null;
                    byte[] b = new byte[length]; Array.Copy(all, offset, b, 0, length); return b;
                });
                server.RaiseEndRead(projectId, _dev.id, read == null ? eBelraVexResultAsyncOperation.kBelraVexResultAsyncOperationReadError
                    : eBelraVexResultAsyncOperation.kBelraVexResultAsyncOperationSuccess, read);
            });
        }

        void write(int index, int offset, byte[] buffer, int length, bool whole)
        {
            BelraVexObjectsServerClass server = _dev.Project.Server;
            int projectId = _dev.Project.id;
            server.Later(delegate
            {
                bool ok = true;
                _dev.ChangeWire(w =>
                {
                    FileData f = w.Files[index];
                    if (whole) f.Size = length;
                    if (offset < 0 || length > buffer.Length) { ok = false; return; }
                    if (offset + length > f.Size) f.Size = offset + length;
                    Array.Copy(buffer, 0, f.Bytes, offset, length);
                    // the application database in place: the node restarts and announces itself
                    if (f.Id == 0xEFFE && offset + length == f.Size) { w.Resets++; w.ServicePins++; }
                });
                server.RaiseFileTransfer(projectId, _dev.id, 100);
                server.RaiseEndWrite(projectId, _dev.id, ok ? eBelraVexResultAsyncOperation.kBelraVexResultAsyncOperationSuccess
                    : eBelraVexResultAsyncOperation.kBelraVexResultAsyncOperationWriteError, ok ? length : 0);
            });
        }
    }
}
