// Stand-in for the LOOM object server interop (WelviLia): the object server, its projects, devices, NVs, CPs,
// direct messaging and file transfer, answering from the network model (Model.cs).
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace WelviLia
{
    /// <summary>
    /// Imitates an object server client over a shared network model. Each wrapper (project list,
    /// project, devices, folders, scan) keeps only ids and reads or changes the model on every call
    /// through BelraVexNetwork.Use and Change, so it always reflects the model's current state.
    /// Indexers count from 1. The server class keeps the ids of the projects it opened and raises
    /// events only while events are enabled. The first ServicePin handler starts a 200 ms timer
    /// that compares the service pin counts of wire devices and raises ServicePin for every count
    /// that rose, once for each opened project on that device's interface.
    /// </summary>
    public interface _BelraVexObjectsServer
    {
        int clientId { get; set; }
        int id { get; }
        BelraVexProjects projects { get; }
        BelraVexAvailableInterfaces availableInterfaces { get; }
        void SetApplication(string key, eBelraVexTypeApplication type);
        void set_eventSubscribed(eBelraVexEvents ev, bool subscribed);
        void SetCustomerIdentifier(string identifier);
        BelraVexProject get_cloneProject(int projectId);
        void DisableAllEvents();
        void CloseAll();
        void Free();
    }

    public interface BelraVexObjectsServer : _BelraVexObjectsServer, __BelraVexObjectsServer_Event { }

    public class BelraVexObjectsServerClass : BelraVexObjectsServer
    {
        static int s_nextClient = 1;
        int _clientId;
        bool _eventsEnabled = true;
        Timer _servicePinPoll;
        Dictionary<string, int> _servicePins;
        /// <summary>The projects this server (client) opened: the server opens the interface for them.</summary>
        internal readonly List<int> Opened = new List<int>();

        public BelraVexObjectsServerClass() { _clientId = Interlocked.Increment(ref s_nextClient); }

        public int clientId { get { return _clientId; } set { _clientId = value; } }
        public int id { get { return _clientId; } }
        public BelraVexProjects projects { get { return new BelraVexProjects(this); } }
        public BelraVexAvailableInterfaces availableInterfaces
        {
            get { return new BelraVexAvailableInterfaces(BelraVexNetwork.Use(m => m.Interfaces.ToArray(), false)); }
        }
        public void SetApplication(string key, eBelraVexTypeApplication type) { }
        public void set_eventSubscribed(eBelraVexEvents ev, bool subscribed) { }
        public void SetCustomerIdentifier(string identifier) { }
        public BelraVexProject get_cloneProject(int projectId) { return new BelraVexProject(this, projectId); }
        public void DisableAllEvents() { _eventsEnabled = false; stopPoll(); }
        public void CloseAll() { stopPoll(); }
        public void Free() { }

        #region events
        __BelraVexObjectsServer_ServicePinEventHandler _servicePin;
        public event __BelraVexObjectsServer_ServicePinEventHandler ServicePin
        {
            add { _servicePin += value; startPoll(); }
            remove { _servicePin -= value; if (_servicePin == null) stopPoll(); }
        }
        public event __BelraVexObjectsServer_AddDiscoveredDeviceExEventHandler AddDiscoveredDeviceEx;
        public event __BelraVexObjectsServer_ScanErrorOnDeviceEventHandler ScanErrorOnDevice;
        public event __BelraVexObjectsServer_AdvancementExEventHandler AdvancementEx;
        public event __BelraVexObjectsServer_FileTransferAdvancementExEventHandler FileTransferAdvancementEx;
        public event __BelraVexObjectsServer_EndAsyncDownloadEventHandler EndAsyncDownload;
        public event __BelraVexObjectsServer_EndAsynchronousReadFileEventHandler EndAsynchronousReadFile;
        public event __BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler EndAsynchronousWriteFile;

        internal void RaiseDiscovered(int projectId, int objectId, string nid, string pid)
        {
            var h = AddDiscoveredDeviceEx; if (h != null && _eventsEnabled) h(projectId, (int)eBelraVexClasses.eDevice, objectId, nid, pid);
        }
        internal bool RaiseScanError(int projectId, string nid, string pid, string text)
        {
            bool cancel = false;
            var h = ScanErrorOnDevice; if (h != null && _eventsEnabled) h(projectId, nid, pid, text, ref cancel);
            return cancel;
        }
        internal void RaiseAdvancement(int projectId, int objectId, int value)
        {
            var h = AdvancementEx; if (h != null && _eventsEnabled) h(projectId, (int)eBelraVexClasses.eDevice, objectId, 0, 0, value);
        }
        internal void RaiseFileTransfer(int projectId, int deviceId, int value)
        {
            bool cancel = false;
            var h = FileTransferAdvancementEx; if (h != null && _eventsEnabled) h(projectId, deviceId, 0, value, ref cancel);
        }
        internal void RaiseEndDownload(int projectId, int deviceId, eBelraVexResultAsyncDownload r)
        {
            var h = EndAsyncDownload; if (h != null && _eventsEnabled) h(projectId, deviceId, r);
        }
        internal void RaiseEndRead(int projectId, int deviceId, eBelraVexResultAsyncOperation r, byte[] data)
        {
            var h = EndAsynchronousReadFile; if (h != null && _eventsEnabled) h(projectId, deviceId, r, data == null ? 0 : data.Length, true, data);
        }
        internal void RaiseEndWrite(int projectId, int deviceId, eBelraVexResultAsyncOperation r, int length)
        {
            var h = EndAsynchronousWriteFile; if (h != null && _eventsEnabled) h(projectId, deviceId, r, length, true);
        }

        /// <summary>Completion events come from the server's own thread, after the call returned.</summary>
        internal void Later(Action a)
        {
            ThreadPool.QueueUserWorkItem(delegate { Thread.Sleep(5); a(); });
        }

        // Service pin messages heard on the wire of every open project's interface.
        void startPoll()
        {
            if (_servicePinPoll != null) return;
            _servicePins = countServicePins();
            _servicePinPoll = new Timer(delegate { pollServicePins(); }, null, 200, 200);
        }

        void stopPoll()
        {
            Timer t = _servicePinPoll; _servicePinPoll = null;
            if (t != null) t.Dispose();
        }

        Dictionary<string, int> countServicePins()
        {
            return BelraVexNetwork.Use(m =>
            {
                var d = new Dictionary<string, int>();
                foreach (WireDevice w in m.Wire) d[w.NeuronId + "|" + w.ProgramId + "|" + w.Interface] = w.ServicePins;
                return d;
            }, false);
        }

        void pollServicePins()
        {
            Dictionary<string, int> now;
            try { now = countServicePins(); } catch (IOException) { return; }
            foreach (KeyValuePair<string, int> e in now)
            {
                int before;
                if (_servicePins.TryGetValue(e.Key, out before) && e.Value > before)
                {
                    string[] k = e.Key.Split('|');
                    foreach (int projectId in BelraVexProject.OpenedBy(this, k[2]))
                    {
                        var h = _servicePin; if (h != null && _eventsEnabled) h(projectId, k[0], k[1]);
                    }
                }
            }
            _servicePins = now;
        }
        #endregion
    }

    public class BelraVexAvailableInterfaces
    {
        string[] _names;
        internal BelraVexAvailableInterfaces(string[] names) { _names = names; }
        public int count { get { return _names.Length; } }
        public string this[int index] { get { return _names[index - 1]; } }
    }

    public class BelraVexProjects
    {
        BelraVexObjectsServerClass _server;
        internal BelraVexProjects(BelraVexObjectsServerClass server) { _server = server; }
        public int count { get { return BelraVexNetwork.Use(m => m.Projects.FindAll(p => !p.Removed).Count, false); } }
        public BelraVexProject this[int index] { get { return new BelraVexProject(_server, BelraVexNetwork.Use(m => m.Projects.FindAll(p => !p.Removed)[index - 1].Id, false)); } }

        public BelraVexProject Add(string name, string logDir, int backBoneStdId, int backBoneSubnet, string description, string networkInterface, bool useExistingDatabase)
        {
            int id = BelraVexNetwork.Use(m =>
            {
                if (!m.Interfaces.Contains(networkInterface))
                    throw new ArgumentException("Network interface not found: " + networkInterface);
                ProjectData p = m.Projects.Find(r => r.Removed && r.Name == name);
                if (p != null) { p.Removed = false; p.Interface = networkInterface; }
                else
                {
                    p = new ProjectData { Id = m.NextId++, Name = name, Interface = networkInterface };
                    m.Projects.Add(p);
                }
                return p.Id;
            }, true);
            BelraVexProject proj = new BelraVexProject(_server, id);
            proj.OpenProject();
            return proj;
        }

        public void Remove(string name)
        {
            BelraVexNetwork.Change(m =>
            {
                foreach (ProjectData p in m.Projects.FindAll(r => r.Name == name && !r.Removed))
                {
                    p.Removed = true; p.LogicalAddress = "";
                    p.Folders.Clear(); p.Devices.Clear(); p.Discovered.Clear();
                }
            });
        }
    }

    public interface _BelraVexProject
    {
        int id { get; }
        bool isOpened { get; }
        void OpenProject();
        void CloseProject();
        void RestoreDevices();
        BelraVexProjectSettings projectSettings { get; }
        BelraVexDevices devices { get; }
        BelraVexDevices discoveredDevices { get; }
        BelraVexFolders folders { get; }
        BelraVexDirectMessaging directMessaging { get; }
        BelraVexScan scan { get; }
    }

    public class BelraVexProject : _BelraVexProject
    {
        internal readonly BelraVexObjectsServerClass Server;
        readonly int _id;

        internal BelraVexProject(BelraVexObjectsServerClass server, int id) { Server = server; _id = id; }

        internal static List<int> OpenedBy(BelraVexObjectsServerClass server, string networkInterface)
        {
            List<int> ids;
            lock (server.Opened) ids = new List<int>(server.Opened);
            return ids.FindAll(id => BelraVexNetwork.Use(m => m.Project(id) != null && m.Project(id).Interface == networkInterface, false));
        }

        internal ProjectData Data(NetModel m)
        {
            ProjectData p = m.Project(_id);
            if (p == null) throw new InvalidOperationException("Project removed");
            return p;
        }

        public int id { get { return _id; } }
        public string Name { get { return BelraVexNetwork.Use(m => Data(m).Name, false); } }
        public string networkInterface { get { return BelraVexNetwork.Use(m => Data(m).Interface, false); } }
        public eBelraVexAttachment attachment { get; set; }
        public bool isOpened { get { lock (Server.Opened) return Server.Opened.Contains(_id); } }
        public void OpenProject() { lock (Server.Opened) if (!isOpened) Server.Opened.Add(_id); }
        public void CloseProject() { lock (Server.Opened) Server.Opened.Remove(_id); }
        public void RestoreDevices() { }
        public BelraVexProjectSettings projectSettings { get { return new BelraVexProjectSettings(); } }
        public BelraVexDevices devices { get { return new BelraVexDevices(this, false); } }
        public BelraVexDevices discoveredDevices { get { return new BelraVexDevices(this, true); } }
        public BelraVexFolders folders { get { return new BelraVexFolders(this); } }
        public BelraVexDirectMessaging directMessaging { get { return new BelraVexDirectMessaging(this); } }
        public BelraVexScan scan { get { return new BelraVexScan(this); } }

        /// <summary>The address the network interface itself uses on the network ("subnet.node").</summary>
        public string localAddress
        {
            get { return BelraVexNetwork.Use(m => Data(m).LogicalAddress, false); }
            set { BelraVexNetwork.Change(m => Data(m).LogicalAddress = value); }
        }

        public object get_objectById(int objectId, eBelraVexClasses classId)
        {
            // NV and CP ids: device id * 1000 + 1 + index (CPs from 500 on)
            int devId = objectId / 1000, rest = objectId % 1000;
            BelraVexDevice dev = BelraVexNetwork.Use(m =>
            {
                bool disc; DevRef r = Data(m).Find(devId, out disc);
                return r == null ? null : new BelraVexDevice(this, r.Id, r.NeuronId);
            }, false);
            if (dev == null) return null;
            if (classId == eBelraVexClasses.eConfiguration)
                foreach (BelraVexNetworkVariable nv in dev.networkVariables.All())
                    foreach (BelraVexConfiguration c in nv.configurations.All())
                        if (c.id == objectId) return c;
            if (classId == eBelraVexClasses.eNetworkVariable)
                foreach (BelraVexNetworkVariable nv in dev.networkVariables.All())
                    if (nv.id == objectId) return nv;
            return null;
        }
    }

    public class BelraVexProjectSettings
    {
        public int transmitTimer { get; set; }
    }

    public class BelraVexFolders
    {
        BelraVexProject _proj;
        internal BelraVexFolders(BelraVexProject proj) { _proj = proj; }
        public BelraVexFolder Add(string name)
        {
            BelraVexNetwork.Change(m => { if (!_proj.Data(m).Folders.Contains(name)) _proj.Data(m).Folders.Add(name); });
            return new BelraVexFolder(name);
        }
        public BelraVexFolder this[string name]
        {
            get
            {
                if (!BelraVexNetwork.Use(m => _proj.Data(m).Folders.Contains(name), false))
                    throw new ArgumentException("Folder not found: " + name);
                return new BelraVexFolder(name);
            }
        }
    }

    public class BelraVexFolder
    {
        internal BelraVexFolder(string name) { Name = name; }
        public string Name { get; private set; }
    }

    /// <summary>Scan of the project's network interface: every node heard on the wire goes to the discovered devices.</summary>
    public class BelraVexScan
    {
        BelraVexProject _proj;
        internal BelraVexScan(BelraVexProject proj) { _proj = proj; }
        public bool cancel { get; set; }

        public bool Launch()
        {
            List<WireDevice> heard = BelraVexNetwork.Use(m => m.Wire.FindAll(w => w.Interface == _proj.Data(m).Interface), false);
            int n = 0;
            foreach (WireDevice w in heard)
            {
                if (cancel) return false;
                BelraVexDevices disc = _proj.discoveredDevices;
                BelraVexDevice known = _proj.devices.get_itemByNeuronId(w.NeuronId) ?? disc.get_itemByNeuronId(w.NeuronId);
                if (known == null)
                {
                    known = disc.AddToDiscovered("Device" + w.NeuronId, w.NeuronId);
                    _proj.Server.RaiseDiscovered(_proj.id, known.id, w.NeuronId, w.ProgramId);
                }
                _proj.Server.RaiseAdvancement(_proj.id, known.id, ++n * 100 / heard.Count);
            }
            return true;
        }
    }

    public class BelraVexDevices
    {
        BelraVexProject _proj;
        bool _discovered;
        internal BelraVexDevices(BelraVexProject proj, bool discovered) { _proj = proj; _discovered = discovered; }

        public object templateForAdd { get; set; }
        public object channelForAdd { get; set; }
        public object subnetForAdd { get; set; }
        public BelraVexFolder folderForAdd { get; set; }

        List<DevRef> list(NetModel m) { return _discovered ? _proj.Data(m).Discovered : _proj.Data(m).Devices; }

        public int count { get { return BelraVexNetwork.Use(m => list(m).Count, false); } }
        public BelraVexDevice this[int index] { get { return get_item(index); } }
        public BelraVexDevice get_item(int index)
        {
            return BelraVexNetwork.Use(m => { DevRef r = list(m)[index - 1]; return new BelraVexDevice(_proj, r.Id, r.NeuronId); }, false);
        }

        public BelraVexDevice get_itemByNeuronId(string neuronId)
        {
            return BelraVexNetwork.Use(m =>
            {
                DevRef r = list(m).Find(d => string.Equals(d.NeuronId, neuronId, StringComparison.OrdinalIgnoreCase));
                return r == null ? null : new BelraVexDevice(_proj, r.Id, r.NeuronId);
            }, false);
        }

        public void RemoveById(int id) { BelraVexNetwork.Change(m => list(m).RemoveAll(d => d.Id == id)); }

        /// <summary>Reads the node from the network (it must answer) and adds it with its interface to the project.</summary>
        public BelraVexDevice AddFromNetwork(string name, string neuronId, ref bool subnetError)
        {
            subnetError = false;
            BelraVexDevice dev = BelraVexNetwork.Use(m =>
            {
                mustAnswer(m, neuronId);
                ProjectData p = _proj.Data(m);
                p.Discovered.RemoveAll(d => string.Equals(d.NeuronId, neuronId, StringComparison.OrdinalIgnoreCase));
                DevRef r = new DevRef { Id = m.NextId++, Name = name, NeuronId = neuronId.ToLowerInvariant() };
                p.Devices.Add(r);
                return new BelraVexDevice(_proj, r.Id, r.NeuronId);
            }, true);
            _proj.Server.RaiseAdvancement(_proj.id, dev.id, 100);
            return dev;
        }

        void mustAnswer(NetModel m, string neuronId)
        {
            WireDevice w = m.Find(neuronId);
            if (w == null || w.Interface != _proj.Data(m).Interface)
                throw new InvalidOperationException("Device " + neuronId + " does not answer");
        }

        /// <summary>The node is asked for its program ID: a node that does not answer is not discovered.</summary>
        public BelraVexDevice AddToDiscovered(string name, string neuronId)
        {
            if (neuronId == null || neuronId.Length != 12)
                throw new ArgumentException("Bad neuron ID " + neuronId);
            Convert.ToInt64(neuronId, 16);
            return BelraVexNetwork.Use(m =>
            {
                mustAnswer(m, neuronId);
                DevRef r = new DevRef { Id = m.NextId++, Name = name, NeuronId = neuronId.ToLowerInvariant() };
                _proj.Data(m).Discovered.Add(r);
                return new BelraVexDevice(_proj, r.Id, r.NeuronId);
            }, true);
        }
    }
}
