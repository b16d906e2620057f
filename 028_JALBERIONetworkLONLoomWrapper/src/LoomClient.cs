/*
 * Wraps a BelraVex objects server and one of its projects so that devices and network values can
 * be reached by neuron ID or by unique item ID. A client either creates its own server and
 * attaches a named project, or is cloned from another client by reusing its client and project IDs
 * on the calling thread. OpenNetwork and CloseNetwork create, reuse, attach and detach the
 * project, while the device methods and the value provider work through the attached project.
 * Accessors compare the calling thread with the creating thread and only log a mismatch. Server
 * progress callbacks are forwarded to subscribers through one shared args object, and every COM
 * reference taken is released explicitly.
 */
using System;
using System.Diagnostics;
using JALBERIO.Common;
using WelviLia;
using JALBERIO.Network;

namespace JALBERIO.Network.LON.LoomWrapper
{
    public abstract class LoomClient : IDisposable
    {
        /// <summary>
        /// Registered with the server by _createLoomServer through SetApplication.
        /// </summary>
        public const string APPKEY = "YOUR_APP_KEY";
        /// <summary>
        /// Default project name, used when no name or a null name is given, and also set as the
        /// customer identifier.
        /// </summary>
        public const string PROJECTNAME = "YOUR_CUSTOMER_IDENTIFIER";
        /// <summary>
        /// Initial value of transmitTimer, which is later applied to the project settings and to
        /// the direct messaging object.
        /// </summary>
        const int TRANSMIT_TIMER_VALUE = 12;

        /// <summary>
        /// Folder that _createProject adds to new projects and that exploreDevice puts explored
        /// devices into.
        /// </summary>
        protected const string DEF_FOLDERNAME = "Devices";
        /// <summary>
        /// Subdirectory of the application startup path passed as the log directory when a project
        /// is created.
        /// </summary>
        const string DEF_NETWORKNAME = "Network";

        private bool isDisposed = false;
        /// <summary>
        /// Only selects which trace message _threadSafetyCheck writes; neither value stops a call
        /// from another thread.
        /// </summary>
        public bool AllowCallbackHandlingFromDifferentThread;
        /// <summary>
        /// Copied into the Units of every value returned by getNetworkItemValue.
        /// </summary>
        protected int measurementIndex = 0;
        private WelviLia.BelraVexObjectsServer _loomServer;
        private WelviLia.BelraVexProject _proj;
        private LongOperationProgressUpdate _progrListener;
        /// <summary>
        /// Volatile because progress callbacks may arrive on another thread; one instance is reused
        /// for every callback and only its progress is updated.
        /// </summary>
        protected volatile LongOperationProgressEventArgs _progrDetails;
        private WelviLia.BelraVexDirectMessaging _directMessaging;
        /// <summary>
        /// True for clones, which release only their own COM reference in Dispose instead of
        /// shutting the server down; _attachProject resets it to false.
        /// </summary>
        private bool _bClone;
        /// <summary>
        /// Set only when _attachProject opened the project itself, so that _detachProject closes
        /// only a project this client opened.
        /// </summary>
        private bool _bCloseProjectRequired = false;
        /// <summary>
        /// Makes CloseNetwork run the detach once; the multiOpenClose constructor starts with it
        /// true.
        /// </summary>
        private bool _bNetworkIsClosed;
        private bool _bEnableOpenCloseLoop;
        private string _catalogPath;
        private JALBERIO.Network.IValueProvider _dataProvider;
        /// <summary>
        /// Read at attach time and when directMessaging is created, so later changes reach neither
        /// until a re-attach or invalidateCachedData.
        /// </summary>
        private int transmitTimer = TRANSMIT_TIMER_VALUE;
        /// <summary>
        /// Recorded by _attachProject so that the clone constructor can reach the same project
        /// through another server object.
        /// </summary>
        private int _clientID, _projectID;
        /// <summary>
        /// Hash code of the thread that created the server or the clone, compared in canYouUseMe
        /// and _threadSafetyCheck.
        /// </summary>
        private int _threadID;
        /// <summary>
        /// Shared count of servers created by non-clones; raised in _createLoomServer, lowered in
        /// Dispose and used only in trace output.
        /// </summary>
        private static int _loomServerCount = 0;

        /// <summary>
        /// Implemented by subclasses; the copy constructor below is the shown way to build a client
        /// bound to the calling thread.
        /// </summary>
        protected abstract LoomClient clone();
        /// <summary>
        /// Created lazily on first read and kept for the lifetime of the client.
        /// </summary>
        public IValueProvider dataProvider
        {
            get
            {
                if (_dataProvider == null)
                    _dataProvider = new LoomClientItemProvider(this);
                return _dataProvider;
            }
        }

        /// <summary>
        /// Creates the server but attaches no project, so proj stays null until OpenNetwork
        /// succeeds.
        /// </summary>
        protected LoomClient(bool multiOpenClose)
        {
            _createLoomServer();
            _bNetworkIsClosed = true;
            _bEnableOpenCloseLoop = multiOpenClose;
        }

        /// <summary>
        /// Builds a new server object on the current thread, gives it the original's clientId and
        /// fetches the project with get_cloneProject. The project is not opened here and
        /// _bCloseProjectRequired stays false, so a clone never closes the project. Progress
        /// subscribers are shared with the original, while the args object is new.
        /// </summary>
        protected LoomClient(LoomClient original)
        {
            isDisposed = false;
            measurementIndex = 0;
            _bCloseProjectRequired = false;
            transmitTimer = TRANSMIT_TIMER_VALUE;

            _bClone = true;
            _threadID = System.Threading.Thread.CurrentThread.GetHashCode();
            _clientID = original._clientID;
            _projectID = original._projectID;
            
            // A clone made on the original's own thread is allowed and only logged.
            if (_threadID == original._threadID)
                Trace.WriteLine("Why are you creating a clone for/from the same thread");
            _loomServer = new WelviLia.BelraVexObjectsServerClass();
            // Logs the new object's own clientId before the original's is assigned.
            Trace.WriteLine("cloned loom client=" + (_loomServer as WelviLia._BelraVexObjectsServer).clientId +
                " threadID=" + System.Threading.Thread.CurrentThread.GetHashCode());
            (_loomServer as WelviLia._BelraVexObjectsServer).clientId = original._clientID;
            // The clientId is set first, and the project is then requested by the original's
            // project ID.
            _proj = (_loomServer as WelviLia._BelraVexObjectsServer).get_cloneProject(_projectID);
            _progrListener = original._progrListener;
            _progrDetails = createEmptyProgress();

            _directMessaging = null;
            isDisposed = false;
        }
        
        /// <summary>
        /// Uses PROJECTNAME as the project name.
        /// </summary>
        protected LoomClient() : this(PROJECTNAME) { }

        /// <summary>
        /// The project must already exist, since _attachProject throws when no project has that
        /// name. Any failure is rethrown as JALBERIOLoomException with only the message, losing the
        /// original exception type.
        /// </summary>
        protected LoomClient(string projectName)
        {
            try
            {
                _createLoomServer();

                (_loomServer as WelviLia._BelraVexObjectsServer).SetCustomerIdentifier(projectName);
                _attachProject(projectName);
            }
            catch (Exception ex)
            {
                throw new JALBERIOLoomException(ex.Message);
            }
            // Marked open only when the attach succeeded.
            _bNetworkIsClosed = false;
        }

        public void NOP()
        {
            int id = (_loomServer as _BelraVexObjectsServer).id;
        }

        /// <summary>
        /// A null project name means PROJECTNAME. An existing project is reused as is, ignoring
        /// networkInterface, unless bRemoveIfExist is set; in that case it is closed if open,
        /// removed and created anew. Failures come back as JALBERIOLoomException carrying only the
        /// original message.
        /// </summary>
        protected bool OpenNetwork(string networkInterface, string projectName, bool bRemoveIfExist)
        {
            try
            {
                if (projectName == null)
                    projectName = PROJECTNAME;
                (_loomServer as WelviLia._BelraVexObjectsServer).SetCustomerIdentifier(
                    projectName);

                BelraVexProject proj = null;
                BelraVexProjects projs = (_loomServer as WelviLia._BelraVexObjectsServer).projects;

                // The projects collection is 1-based. References to projects that do not match are
                // released each round; on a match the loop breaks and keeps proj.
                for (int i = 1; i <= projs.count; i++)
                {
                    proj = projs[i];
                    if (proj.Name == projectName)
                        break;
                    if (System.Runtime.InteropServices.Marshal.IsComObject(proj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(proj);
                    proj = null;
                }
                if (proj != null)
                {
                    if (bRemoveIfExist)
                    {
                        if ((proj as _BelraVexProject).isOpened)
                            proj.CloseProject();

                        // Removed by name and recreated. _createProject leaves the new project
                        // closed, so _attachProject opens it and sets _bCloseProjectRequired.
                        projs.Remove(projectName);
                        _createProject(networkInterface, projectName);
                    }
                    // The found reference is released in both branches, because _attachProject
                    // looks the project up again by name.
                    if (System.Runtime.InteropServices.Marshal.IsComObject(proj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(proj);
                    proj = null;
                }
                else
                    _createProject(networkInterface, projectName);

                // Example: a null name becomes PROJECTNAME; if no such project exists it is
                // created and closed, then opened here and later closed again by _detachProject.
                _attachProject(projectName);
                if (System.Runtime.InteropServices.Marshal.IsComObject(projs)) System.Runtime.InteropServices.Marshal.ReleaseComObject(projs);
                projs = null;
            }
            catch (Exception ex)
            {
                throw new JALBERIOLoomException(ex.Message);
            }
            // Reached only without an exception, so the method returns true or throws.
            _bNetworkIsClosed = false;
            return true;
        }

        /// <summary>
        /// Returns false when already closed, so a second call, for example from Dispose, does
        /// nothing. The flag is set before detaching, so the network counts as closed even if
        /// _detachProject throws.
        /// </summary>
        protected bool CloseNetwork()
        {
            if (_bNetworkIsClosed)
                return false;
            _bNetworkIsClosed = true;
            _detachProject();
            return true;
        }

        /// <summary>
        /// Looks in the configured devices first and then in the discovered devices. Returns true
        /// only when a device with that neuron ID was found and RemoveById did not throw. A throw
        /// in the first search nulls dev, which sends the search to the discovered list.
        /// </summary>
        protected bool removeDevice(string neuronID)
        {
            BelraVexDevice dev = null;
            BelraVexDevices devs;
            int id;
            try
            {
                devs = (proj as _BelraVexProject).devices;
                dev = devs.get_itemByNeuronId(neuronID);
                if (dev != null)
                {
                    id = dev.id;
                    // The COM reference is released before removal because only the id is needed.
                    // dev stays non-null as the marker that a device was found.
                    if (System.Runtime.InteropServices.Marshal.IsComObject(dev)) System.Runtime.InteropServices.Marshal.ReleaseComObject(dev);
                    devs.RemoveById(id);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("ex " + ex.Message);
                if (dev != null)
                {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(dev)) System.Runtime.InteropServices.Marshal.ReleaseComObject(dev);
                    dev = null;
                }
            }
            // Reached when no configured device matched or its removal threw.
            if (dev == null)
            {
                try
                {
                    devs = (proj as _BelraVexProject).discoveredDevices;
                    dev = devs.get_itemByNeuronId(neuronID);
                    if (dev != null)
                    {
                        id = dev.id;
                        if (System.Runtime.InteropServices.Marshal.IsComObject(dev)) System.Runtime.InteropServices.Marshal.ReleaseComObject(dev);
                        devs.RemoveById(id);
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine("ex " + ex.Message);
                    if (dev != null)
                    {
                        if (System.Runtime.InteropServices.Marshal.IsComObject(dev)) System.Runtime.InteropServices.Marshal.ReleaseComObject(dev);
                        dev = null;
                    }
                }
            }
            
            if (dev == null)
                return false;
            return true;
        }

        /// <summary>
        /// Any existing copy is removed first (the result is ignored). The device is then added
        /// from the network under a new unique name in the Devices folder. If that fails the neuron
        /// ID is recorded as discovered and false is returned. Exceptions from reading the devices
        /// collection are not caught.
        /// </summary>
        protected bool exploreDevice(string neuronID)
        {
            bool bSuccess = false;
            string UniqueName = _createUniqueName();
            removeDevice(neuronID);
            BelraVexDevices devs =(proj as _BelraVexProject).devices;
            BelraVexDevice dev = null;
            try
            {
                bool bSubnetError = false;
                // Template, channel and subnet are cleared so that only the folder applies.
                // bSubnetError is not examined, so only an exception counts as failure.
                devs.templateForAdd = null;
                devs.channelForAdd = null;
                devs.subnetForAdd = null;
                devs.folderForAdd = (proj as _BelraVexProject).folders[DEF_FOLDERNAME];
                dev = devs.AddFromNetwork(UniqueName, neuronID, ref bSubnetError);
                bSuccess = true;
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Cannot be explored " + ex.Message);
                dev = null;
            }
            if(!bSuccess)
                addToDiscovered(neuronID);
            return bSuccess;
        }

        /// <summary>
        /// Scans the discovered devices (1-based, hence i + 1) for an exact neuron ID match.
        /// Returns true when the device is already present or was added, and false only if
        /// AddToDiscovered throws. Exceptions during the scan propagate.
        /// </summary>
        protected bool addToDiscovered(string neuronID)
        {
            bool bSuccess = false;
            BelraVexDevices devs = (proj as _BelraVexProject).discoveredDevices;
            BelraVexDevice dev;
            for (int i = 0; i < devs.count; i++)
            {
                dev = devs.get_item(i + 1);
                if (dev.neuronId.Equals(neuronID))
                {
                    bSuccess = true;
                    break;
                }
            }
            if (!bSuccess)
            {
                try
                {
                    string UniqueName = _createUniqueName();
                    dev = devs.AddToDiscovered(UniqueName, neuronID);
                    bSuccess = true;
                }
                catch (Exception ex)
                {
                    Trace.WriteLine("Cannot be discoverd " + ex.Message);
                }
            }
            return bSuccess;
        }

        /// <summary>
        /// Server progress callback. The listener is copied to a local first so the delegate cannot
        /// be set to null between the check and the call. Only advValue is passed on; the project,
        /// class, object, type and phase arguments are ignored.
        /// </summary>
        protected void loomServer_Advancement(int projectId, int classId, int objectId, int typeAdvancement, int phaseAdvancement, int advValue)
        {
            LongOperationProgressUpdate doAdv = _progrListener;
            LongOperationProgressEventArgs args;
            if (doAdv != null)
            {
                if (_progrDetails == null)
                {
                    _progrDetails = createEmptyProgress();
                    Trace.Write("Recreated!!!!! this " + GetHashCode());
                    Trace.WriteLine(" thread " + System.Threading.Thread.CurrentThread.GetHashCode());
                }
                args = _progrDetails;
                if (args != null)
                {
                    args.progress = advValue;
                    doAdv(this, args);
                }
            }
        }

        /// <summary>
        /// Same forwarding for file transfers. cancel is never set, so this handler never cancels a
        /// transfer.
        /// </summary>
        protected void loomServer_FileTransferAdvancement(int projectId, int deviceId, int phaseAdvancement, int advValue, 
            ref bool cancel)
        {
            LongOperationProgressUpdate doAdv = _progrListener;
            LongOperationProgressEventArgs args;
            if (doAdv != null)
            {
                if (_progrDetails == null)
                    _progrDetails = createEmptyProgress();
                args = _progrDetails;
                if (args != null)
                {
                    args.progress = advValue;
                    doAdv(this, args);
                }
            }
        }

        /// <summary>
        /// Blank description, zero info and zero progress; it is used wherever a fresh args object
        /// is needed.
        /// </summary>
        protected static LongOperationProgress createEmptyProgress()
        {
            LongOperationProgress progres = new LongOperationProgress();
            progres.actionDescr = "";
            progres.actionInfo = 0;
            progres.progress = 0;
            return progres;
        }

        /// <summary>
        /// True only on the thread that created this server or clone; code on any other thread
        /// should work through a clone.
        /// </summary>
        public bool canYouUseMe
        {
            get
            {
                return _threadID == System.Threading.Thread.CurrentThread.GetHashCode();
            }
        }

        /// <summary>
        /// Progress of the long operations (explore, downloads, file transfers) of this client.
        /// </summary>
        public event LongOperationProgressUpdate progress
        {
            add { _progrListener += value; }
            remove { _progrListener -= value; }
        }

        /// <summary>
        /// Affects only values read after it is set.
        /// </summary>
        public int MeasurementSystemIndex
        {
            get { return measurementIndex; }
            set { measurementIndex = value; }
        }

        /// <summary>
        /// The setter does not update the project or an existing direct messaging object; see
        /// transmitTimer.
        /// </summary>
        public int TransmitTimer
        {
            get { return transmitTimer; }
            set { transmitTimer = value; }
        }

        /// <summary>
        /// Called by the garbage collector when we're object's not 
        /// used any more.
        /// </summary>
        ~LoomClient()
        {
            // Passes false, which only marks the client disposed; COM objects are released only on
            // the Dispose() path.
            Dispose(false);
        }

        /// <summary>
        /// isDisposed is set before cleanup, so a repeated call or a call after a failure does
        /// nothing. Cleanup releases the messaging object, closes the network (which detaches the
        /// project), then shuts the server down for non-clones. Any failure is rethrown as
        /// JALBERIOLoomException.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (isDisposed)
                return;
            try
            {
                // _threadSafetyCheck only writes traces; the catch lets disposal go on in any
                // case.
                _threadSafetyCheck();
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Disposing LOOM from a different thread" + ex.Message);
            }
            isDisposed = true;

            if (disposing)
            {
                try
                {
                    if (_loomServer != null)
                    {
                        if (_directMessaging != null)
                        {
                            if (System.Runtime.InteropServices.Marshal.IsComObject(_directMessaging)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_directMessaging);
                            _directMessaging = null;
                        }
                        CloseNetwork();

                        // Releases any project reference that CloseNetwork left in place.
                        if (_proj != null)
                        {
                            if (System.Runtime.InteropServices.Marshal.IsComObject(_proj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_proj);
                            _proj = null;
                        }

                        // Only the owning client shuts the server down, with events disabled first
                        // so that no callbacks arrive during CloseAll and Free.
                        if (!_bClone)
                        {
                            _loomServer.DisableAllEvents();
                            _loomServerCount--;

                            _loomServer.CloseAll();
                            _loomServer.Free();
                        }

                        if (System.Runtime.InteropServices.Marshal.IsComObject(_loomServer)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_loomServer);
                        _loomServer = null;

                        if (_bClone)
                            Trace.WriteLine("Loom Clone disposed remaining=" + _loomServerCount);
                        else
                            Trace.WriteLine("Loom disposed remaining="+_loomServerCount);
                    }
                }
                catch (Exception ex)
                {
                    throw new JALBERIOLoomException(ex.Message);
                }
            }
        }

        public void Dispose()
        {
            System.GC.SuppressFinalize(this);
            // Finalization is suppressed before Dispose(true), so the finalizer is skipped even if
            // cleanup throws.
            Dispose(true);
        }

        #region attributes

        public string CatalogPath
        {
            get { return _catalogPath; }
            // Also passes the value to NLXSynchroValue.CatalogPath.
            set
            {
                _catalogPath = value;
                NLXSynchroValue.CatalogPath = _catalogPath;
            }
        }

        protected WelviLia.BelraVexProject proj
        {
            get
            {
                // Logs a thread mismatch but still returns _proj, which is null while no project
                // is attached.
                _threadSafetyCheck();
                return _proj;
            }
        }

        protected BelraVexObjectsServer loomServer
        {
            get
            {
                _threadSafetyCheck();
                return _loomServer;
            }
        }
        
        /// <summary>
        /// Drops the cached messaging object, so the next directMessaging read fetches a new one
        /// and applies the current transmitTimer.
        /// </summary>
        public virtual void invalidateCachedData()
        {
            if (_directMessaging != null)
            {
                if (System.Runtime.InteropServices.Marshal.IsComObject(_directMessaging)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_directMessaging);
                _directMessaging = null;
            }
        }

        /// <summary>
        /// Created lazily from the attached project; null when no project is attached.
        /// </summary>
        protected virtual BelraVexDirectMessaging directMessaging
        {
            get
            {
                _threadSafetyCheck();

                if (_proj != null && _directMessaging == null)
                {
                    _directMessaging = (_proj as WelviLia._BelraVexProject).directMessaging;
                    _directMessaging.transmitTimer = transmitTimer;
                }
                return _directMessaging;
            }
        }

        #endregion

        #region private & protected methods

        /// <summary>
        /// Searches the projects by name (1-based). The matching reference is kept in _proj, and
        /// the project is opened if needed, has its devices restored and gets the transmit timer.
        /// Its client and project IDs are recorded for clones. References to projects that do not
        /// match, and the collection, are released. Throws when no project matches.
        /// </summary>
        void _attachProject(string projectName)
        {
            bool bSuccess = false;
            if (projectName == null)
                projectName = PROJECTNAME;
            BelraVexProjects projs = (_loomServer as WelviLia._BelraVexObjectsServer).projects;
            int projectCount = projs.count;
            BelraVexProject proj = null;

            for (int projectCounter = 1; projectCounter <= projectCount; projectCounter++)
            {
                proj = (_loomServer as WelviLia._BelraVexObjectsServer).projects[projectCounter];
                if (proj.Name == projectName)
                {
                    _proj = proj;

                    if (!(_proj as _BelraVexProject).isOpened)
                    {
                        (_proj as _BelraVexProject).OpenProject();
                        _bCloseProjectRequired = true;
                    }
                    (_proj as _BelraVexProject).RestoreDevices();
                    (_proj as _BelraVexProject).projectSettings.transmitTimer = transmitTimer;
                    _clientID = (_loomServer as WelviLia._BelraVexObjectsServer).clientId;
                    _projectID = (_proj as _BelraVexProject).id;
                    _bClone = false;
                    bSuccess = true;
                    break;
                }
                if (System.Runtime.InteropServices.Marshal.IsComObject(proj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(proj);
            }
            if (System.Runtime.InteropServices.Marshal.IsComObject(projs)) System.Runtime.InteropServices.Marshal.ReleaseComObject(projs);
            if (!bSuccess)
                throw new JALBERIOLoomException("Project not found name=" + projectName);
        }

        /// <summary>
        /// Releases the messaging object before the project it came from, and closes the project
        /// only when _attachProject opened it.
        /// </summary>
        void _detachProject()
        {
            if (_proj != null)
            {
                if (_directMessaging != null)
                {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(_directMessaging)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_directMessaging);
                    _directMessaging = null;
                }

                if (_bCloseProjectRequired)
                {
                    (_proj as _BelraVexProject).CloseProject();
                    _bCloseProjectRequired = false;
                }

                if (System.Runtime.InteropServices.Marshal.IsComObject(_proj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_proj);
                _proj = null;
            }
        }

        /// <summary>
        /// Never throws; a call from a thread other than the creating one only writes a trace line.
        /// </summary>
        void _threadSafetyCheck()
        {
            if (_threadID != System.Threading.Thread.CurrentThread.GetHashCode())
            {
                if (AllowCallbackHandlingFromDifferentThread)
                    Trace.WriteLine("callback from different thread loomOwner=" + _threadID + " callingTID=" + System.Threading.Thread.CurrentThread.GetHashCode());
                else
                    Trace.WriteLine("Using the Loom from a thread different than the creator one use clone before calling");
            }
        }

        /// <summary>
        /// Records the creating thread, registers the application and subscribes to the
        /// devices-fully-restored event.
        /// </summary>
        void _createLoomServer()
        {
            _loomServer = new WelviLia.BelraVexObjectsServerClass();
            _loomServerCount++;
            _threadID = System.Threading.Thread.CurrentThread.GetHashCode();
            _loomServer.SetApplication(APPKEY, eBelraVexTypeApplication.nwbtaDebugger);
            _loomServer.set_eventSubscribed(eBelraVexEvents.nwbevDevicesFullyRestored, true);

            Trace.WriteLine("loom client=" + _loomServer.clientId + " threadID=" +
                System.Threading.Thread.CurrentThread.GetHashCode());
        }

        /// <summary>
        /// Creates the project with its log directory under the startup path and a simple network
        /// attachment, restores its devices and adds the Devices folder. It then closes the project
        /// and releases every reference, so _attachProject must open it again.
        /// </summary>
        void _createProject(string networkInterface, string projectName)
        {
            BelraVexProjects projs = (_loomServer as WelviLia._BelraVexObjectsServer).projects;
            string logDir = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, DEF_NETWORKNAME);
            BelraVexProject proj = projs.Add(projectName, logDir,
                7, -1, "LoomWrapper", networkInterface, false);
            proj.attachment = eBelraVexAttachment.nwbattSimpleNetwork;
            (proj as _BelraVexProject).RestoreDevices();
            BelraVexFolders fldrs = proj.folders;
            BelraVexFolder fldr = fldrs.Add(DEF_FOLDERNAME);
            (proj as _BelraVexProject).CloseProject();
            if (System.Runtime.InteropServices.Marshal.IsComObject(fldr)) System.Runtime.InteropServices.Marshal.ReleaseComObject(fldr);
            if (System.Runtime.InteropServices.Marshal.IsComObject(fldrs)) System.Runtime.InteropServices.Marshal.ReleaseComObject(fldrs);
            if (System.Runtime.InteropServices.Marshal.IsComObject(proj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(proj);
            if (System.Runtime.InteropServices.Marshal.IsComObject(projs)) System.Runtime.InteropServices.Marshal.ReleaseComObject(projs);
        }

        string _createUniqueName()
        {
            // Produces "Device" followed by the GUID in its default format of 32 hex digits with
            // four hyphens, so names created one after another differ.
            Guid g = Guid.NewGuid(); return "Device" + g.ToString();
        }

        #endregion

        #region IItemValueProvider

        /// <summary>
        /// Routes network items to the container's value methods and lets an ILoomFieldItem handle
        /// its own value with this provider. Anything else throws. An item implementing both
        /// interfaces is treated as a network item.
        /// </summary>
        private class LoomClientItemProvider : IValueProvider
        {
            private LoomClient _container;

            public LoomClientItemProvider(LoomClient container) { _container = container; }

            public IJCIValue getBaseItemValue(IBaseItem baseItem)
            {
                INetworkItem networkItem = baseItem as INetworkItem;
                if (networkItem != null)
                    return _container.getNetworkItemValue(networkItem);

                ILoomFieldItem nonNetworkItem = baseItem as ILoomFieldItem;
                if (nonNetworkItem != null)
                {
                    return nonNetworkItem.GetFieldValue(this);
                }

                throw new Exception("Unexpected IBaseItem");
            }

            public void setBaseItemValue(IBaseItem baseItem, IJCIValue newValue)
            {
                INetworkItem networkItem = baseItem as INetworkItem;
                if (networkItem != null)
                {
                    _container.setNetworkItemValue(networkItem, newValue as IJCIValue);
                    return;
                }

                ILoomFieldItem nonNetworkItem = baseItem as ILoomFieldItem;
                if (nonNetworkItem != null)
                {
                    nonNetworkItem.SetFieldValue(newValue as IJCIValue, this);
                    return;
                }
                
                throw new Exception("Unexpected type");
            }
        }

        /// <summary>
        /// Finds the object by unique ID and class. A missing object gives null; only network
        /// variables and configuration items are read. The raw bytes are turned into a value by the
        /// item's VarType and tagged with measurementIndex. Anything that is not an
        /// ILoomNetworkItem throws.
        /// </summary>
        public JALBERIO.Network.IJCIValue getNetworkItemValue(INetworkItem networkItem)
        {
            ILoomNetworkItem loomItem = networkItem as ILoomNetworkItem;
            if (loomItem != null)
            {
                object obj = proj.get_objectById(loomItem.uniqueID, (eBelraVexClasses)loomItem.classID);
                if (obj == null) return null;
                byte[] rawNet;
                if (obj is BelraVexNetworkVariable) rawNet = (byte[])(obj as BelraVexNetworkVariable).rawNetworkValue;
                else
                    if (obj is BelraVexConfiguration) rawNet = (byte[])(obj as BelraVexConfiguration).rawNetworkValue;
                    else throw new Exception("Unexpected network item: we handle only CP or NV");
                // Released once the raw value has been read.
                if (System.Runtime.InteropServices.Marshal.IsComObject(obj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(obj);

                IJCIValue value = networkItem.VarType.createInstance(rawNet);
                value.Units = measurementIndex;
                return value;
            }
            else throw new Exception("Only ILoomNetworkItem can be handled by a LOOM device");
        }

        /// <summary>
        /// Unlike the read path, a missing object throws here. An item that is not an
        /// ILoomNetworkItem is ignored without any error.
        /// </summary>
        public void setNetworkItemValue(INetworkItem networkItem, IJCIValue newValue)
        {
            ILoomNetworkItem loomItem = networkItem as ILoomNetworkItem;
            if (loomItem != null)
            {
                object obj = proj.get_objectById(loomItem.uniqueID, (eBelraVexClasses)loomItem.classID);
                if (obj == null) throw new Exception("Network item not found");
                if (obj is BelraVexNetworkVariable) (obj as BelraVexNetworkVariable).rawNetworkValue = newValue.rawData;
                else
                    if (obj is BelraVexConfiguration) (obj as BelraVexConfiguration).rawNetworkValue = newValue.rawData;
                    else throw new Exception("Unexpected network item: we handle onle CP or NV");

                if (System.Runtime.InteropServices.Marshal.IsComObject(obj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(obj);
            }
        }
        #endregion
    }
}
