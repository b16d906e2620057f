// Stand-in for the LON network behind the LOOM object server: the nodes on the wire (state, memory, files,
// NVs, CPs) and the server's projects, kept in one state file so every AppDomain and client sees the same network.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Serialization;

namespace WelviLia
{
    public class NetModel
    {
        public List<string> Interfaces = new List<string>();
        public List<WireDevice> Wire = new List<WireDevice>();
        public List<ProjectData> Projects = new List<ProjectData>();
        public int NextId = 100;
        /// <summary>New at every write: a client that holds the model of this stamp need not read the file again.</summary>
        [XmlAttribute] public string Stamp = "";

        public WireDevice Find(string neuronId)
        {
            foreach (WireDevice d in Wire)
                if (string.Equals(d.NeuronId, neuronId, StringComparison.OrdinalIgnoreCase)) return d;
            return null;
        }

        public ProjectData Project(int id)
        {
            foreach (ProjectData p in Projects) if (p.Id == id && !p.Removed) return p;
            return null;
        }
    }

    public class ProjectData
    {
        [XmlAttribute] public int Id;
        [XmlAttribute] public string Name;
        [XmlAttribute] public string Interface;
        [XmlAttribute] public string LogicalAddress = "";
        /// <summary>Removed projects keep their id: one created again under the same name takes it back, so clients
        /// that still hold the project reach the new one.</summary>
        [XmlAttribute] public bool Removed;
        public List<string> Folders = new List<string>();
        public List<DevRef> Devices = new List<DevRef>();
        public List<DevRef> Discovered = new List<DevRef>();

        public DevRef Find(int id, out bool discovered)
        {
            discovered = false;
            foreach (DevRef r in Devices) if (r.Id == id) return r;
            discovered = true;
            foreach (DevRef r in Discovered) if (r.Id == id) return r;
            return null;
        }
    }

    public class DevRef
    {
        [XmlAttribute] public int Id;
        [XmlAttribute] public string Name;
        [XmlAttribute] public string NeuronId;
    }

    public class WireDevice
    {
        [XmlAttribute] public string Interface;
        [XmlAttribute] public string NeuronId;
        [XmlAttribute] public string ProgramId;
        [XmlAttribute] public string Location = "";
        [XmlAttribute] public int Subnet;
        [XmlAttribute] public int Node;
        [XmlAttribute] public byte State = 4;
        [XmlAttribute] public string Manufacturer = "";
        [XmlAttribute] public string DeviceClass = "";
        [XmlAttribute] public string DeviceModel = "";
        [XmlAttribute] public string Description = "";
        [XmlAttribute] public int ServicePins;
        [XmlAttribute] public int Winks;
        [XmlAttribute] public int Resets;
        [XmlAttribute] public string Firmware = "";
        public List<FileData> Files = new List<FileData>();
        public List<NvData> Nvs = new List<NvData>();
        public List<MemCell> Memory = new List<MemCell>();

        public byte ReadByte(int address)
        {
            if (address >= 0xF000 && address < 0xF006)
                return Convert.ToByte(NeuronId.Substring((address - 0xF000) * 2, 2), 16);
            if (address >= 0xF00D && address < 0xF015)
                return Convert.ToByte(ProgramId.Substring((address - 0xF00D) * 2, 2), 16);
            foreach (MemCell c in Memory) if (c.Address == address) return c.Value;
            return 0;
        }

        public void WriteByte(int address, byte value)
        {
            if (address >= 0xF00D && address < 0xF015)
            {
                int i = (address - 0xF00D) * 2;
                ProgramId = ProgramId.Substring(0, i) + value.ToString("X2") + ProgramId.Substring(i + 2);
                return;
            }
            foreach (MemCell c in Memory) if (c.Address == address) { c.Value = value; return; }
            Memory.Add(new MemCell { Address = address, Value = value });
        }
    }

    public class MemCell
    {
        [XmlAttribute] public int Address;
        [XmlAttribute] public byte Value;
    }

    public class FileData
    {
        [XmlAttribute] public int Id;
        [XmlAttribute] public int Size;
        public byte[] Data;

        public byte[] Bytes { get { if (Data == null || Data.Length != Size) { byte[] b = new byte[Size]; if (Data != null) Array.Copy(Data, b, Math.Min(Size, Data.Length)); Data = b; } return Data; } }
    }

    public class NvData
    {
        [XmlAttribute] public int Index;
        [XmlAttribute] public string Name;
        [XmlAttribute] public int TypeIndex;
        [XmlAttribute] public bool Out;
        [XmlAttribute] public int Length;
        [XmlAttribute] public byte[] Value;
        [XmlAttribute] public string SelfDoc = "";
        public List<CpData> Cps = new List<CpData>();
    }

    public class CpData
    {
        [XmlAttribute] public int Index;
        [XmlAttribute] public string Name;
        [XmlAttribute] public int TypeIndex;
        [XmlAttribute] public int Length;
        [XmlAttribute] public byte[] Value;
    }

    /// <summary>
    /// The network as every client sees it: one state file (LON_NETWORK_STATE, else LonNetworkStandIn.xml in the
    /// temporary folder), first filled from the network description embedded here, read and written under a
    /// process-wide lock. Each AppDomain keeps the model it last read or wrote while the file's stamp is unchanged.
    /// </summary>
    public static class BelraVexNetwork
    {
        static readonly Mutex s_lock = new Mutex(false, "WelviLiaLonNetworkStandIn");
        static readonly XmlSerializer s_serializer = new XmlSerializer(typeof(NetModel));
        static readonly Regex s_stamp = new Regex("<NetModel [^>]*Stamp=\"([^\"]*)\"");
        static NetModel s_last;

        public static string StateFile
        {
            get
            {
                string f = Environment.GetEnvironmentVariable("LON_NETWORK_STATE");
                return string.IsNullOrEmpty(f) ? Path.Combine(Path.GetTempPath(), "LonNetworkStandIn.xml") : f;
            }
        }

        public static T Use<T>(Func<NetModel, T> action, bool write)
        {
            s_lock.WaitOne();
            try
            {
                NetModel model = load();
                T result;
                try { result = action(model); }
                catch { s_last = null; throw; } // a change may have been left half made
                if (write)
                {
                    model.Stamp = Guid.NewGuid().ToString("N");
                    using (FileStream fs = File.Create(StateFile))
                        s_serializer.Serialize(fs, model);
                    s_last = model;
                }
                return result;
            }
            finally { s_lock.ReleaseMutex(); }
        }

        public static void Change(Action<NetModel> action)
        {
            Use<object>(m => { action(m); return null; }, true);
        }

        /// <summary>The node's service pin is pressed: it sends its service pin message on the wire.</summary>
        public static void PressServicePin(string neuronId)
        {
            Change(m => { WireDevice d = m.Find(neuronId); if (d != null) d.ServicePins++; });
        }

        /// <summary>Starts again from the network description (all written values lost).</summary>
        public static void Reset()
        {
            s_lock.WaitOne();
            try { if (File.Exists(StateFile)) File.Delete(StateFile); }
            finally { s_lock.ReleaseMutex(); }
        }

        static NetModel load()
        {
            if (!File.Exists(StateFile))
                using (Stream s = typeof(BelraVexNetwork).Assembly.GetManifestResourceStream("WelviLia.Network.xml"))
                    return s_last = (NetModel)s_serializer.Deserialize(s);
            using (FileStream fs = File.OpenRead(StateFile))
            {
                byte[] head = new byte[512];
                Match m = s_stamp.Match(Encoding.UTF8.GetString(head, 0, fs.Read(head, 0, head.Length)));
                if (s_last != null && m.Success && m.Groups[1].Value == s_last.Stamp)
                    return s_last;
                fs.Position = 0;
                return s_last = (NetModel)s_serializer.Deserialize(fs);
            }
        }
    }
}
