/**
 * DESCRIPTION: Base Class providing a predefined implementation for the methods mandated by FX PlugIn interface. This class is the base class either for UIBased plugins or for remote plugins
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Threading;
using System.Reflection;
using System.IO;
using System.Runtime.CompilerServices;
using JALBERIO.PlugIns;

using JALBERIO.Network.LON.LoomWrapper;
using System.Drawing;
using JALBERIO.Common.AsynchEngine;
using JALBERIO.Common;


namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    public abstract class CommGalvoZoPlugIn : RemotePlugIn, ILonPlugIn, System.IDisposable
    {
        /// <summary>
        /// Value of clientID that makes downloadApplication, reloadProfile and downloadGWFirmware
        /// refuse to start while the plug-in form is visible. Any other clientID skips that check.
        /// </summary>
        public const int REMOTE_CLIENT = 0;
        public const int LOCAL_UI_CLIENT = 1;

        /// <summary>
        /// Message notifying that GW FW download was started
        /// </summary>
        public const string STR_FW_DOWNLOAD_STARTED = "Firmware Download.....";
        /// <summary>
        /// Message notifying that profile change operation was started
        /// </summary>
        public const string STR_DEVICE_PROFILE_CHANGING = "Profile changing...";
        /// <summary>
        /// Message notifying that Application Download was started
        /// </summary>
        public const string STR_APP_DOWNLOAD_START = "Application Download...";
        /// <summary>
        /// Message notifying that Download operation completed with success
        /// </summary>
        public const string STR_DOWNLOAD_COMPLETED = "Download completed";
        /// <summary>
        /// Message notifying that Profile has been changed
        /// </summary>
        public const string STR_PROFILE_CHANGED = "Profile changed";
        /// <summary>
        /// Message notifying that Download operation failed
        /// </summary>
        public const string STR_DOWNLOAD_FAILED = "Download failed!!";
        /// <summary>
        /// Message notifying that Profile is corrupted after an download operation
        /// </summary>
        public const string STR_PROFILE_CORRUPTED = "Profile corrupted!";

        // PlugIn Events
        private EventHandler lonPlugInEventListeners;
        /// <summary>
        /// Subscribers of the progress event. fireEvents sends them LonPlugInProgressEventArgs for
        /// INTERNAL_OPERATION_PROGRESS_UPDATE, DOWNLOAD_FAILED and DOWNLOAD_COMPLETED.
        /// </summary>
        private EventHandler progressListeners;
        /// <summary>
        /// Subscribers of the public Closed event. The plug-in hooks the form's Closed event only
        /// while this list has subscribers, and relays it through _plugInForm_Closed.
        /// </summary>
        private EventHandler _formClosedListener;

        /// <summary>
        /// True while _plugInForm_Closed is calling Closed subscribers. A Dispose call made in that
        /// window only sets _bDisposeQueued, and the dispose runs after the last subscriber
        /// returns.
        /// </summary>
        private bool _bFiringClosedEvent = false;
        private bool _bDisposeQueued = false;

        // Long operation stuff
        IApplicationDownloader _apdDownloader;

        /// <summary>
        /// STA thread that runs _uiMainLoop. It creates the form, waits for Show, and then runs the
        /// form's message loop.
        /// </summary>
        private Thread _uiThread;              // UI Thread

        //Sync objects
        bool _bUICreated;
        /// <summary>
        /// Starts unsignaled, so the UI thread stops after creating the form. Show sets it to start
        /// the message loop, and Dispose(true) sets it so the thread can leave without running the
        /// form.
        /// </summary>
        private ManualResetEvent _waitForShowCallSem;

        // Local status variables
        private bool _bNothingToBeFired = true;
        /// <summary>
        /// Set by Show. While true, the failure status picked by sendEndOfLongOperationMessages is
        /// stored in _lastDownloadStatus and fired only when the form closes.
        /// </summary>
        private bool _bDeferProfileChangedCurruptedFiring;
        /// <summary>
        /// Key returned by EnterExclusiveMode. It is passed to every engine call made during the
        /// operation and handed back to ExitExclusiveMode. There is one shared field, which works
        /// because _bLongOperationRunning allows only one long operation at a time.
        /// </summary>
        private int _exclusiveModeKey;
        /// <summary>
        /// Failure status waiting to be fired by plugInForm_Closed. It is meaningful only while
        /// _bNothingToBeFired is false.
        /// </summary>
        private LonPlugInOperationStatus _lastDownloadStatus;

        // USed within this class
        CommGalvoZoPlugInMainForm plugInForm;

        // Device information
        string attachedDeviceNID;
        /// <summary>
        /// Network engine built in the constructor from the plug-in name. It is disposed by
        /// Dispose(true), by AbortAll during an operation, and at the end of the UI thread.
        /// Dispose(true) also sets it to null.
        /// </summary>
        EngineBasedLoomNetworkDevice _loomNetworkEngine;

        /// <summary>
        /// Called once per downloadApplication call, so each application download gets a fresh
        /// downloader. sendEndOfDownloadMessages drops it when the download ends.
        /// </summary>
        protected abstract IApplicationDownloader createApplicationDownloader();
        /// <summary>
        /// The constructor and Dispose cast this result to CommGalvoZoPlugInInfo to change its
        /// active-instance counter, so an override must return that type. The constructor calls it
        /// before the derived constructor body runs.
        /// </summary>
        protected abstract ILonPlugInInfo getPlugInInfo();
        /// <summary>
        /// Called on the UI thread by _createUI, so the form and its window handle belong to that
        /// thread.
        /// </summary>
        protected abstract CommGalvoZoPlugInMainForm createPlugInMainForm();


        /// <summary>
        /// Makes Dispose(bool) run its cleanup only once. The UI thread also reads it to skip
        /// Application.Run once the plug-in is disposed.
        /// </summary>
        private bool disposed = false;
        /// <summary>
        /// Set by plugInForm_Closed before it calls Dispose, so Dispose(bool) does not try to close
        /// and dispose a form that is already closing.
        /// </summary>
        private bool bFormClosing = false;

        // Long operation stuff

        private bool _bLongOperationRunning = false;
        /// <summary>
        /// Last action text sent to progress listeners. fireEvents compares against it so the text
        /// is sent only when it changes.
        /// </summary>
        private string _lastActionDetails;

        /*******************************************************
         * PlugIn interface implementation
         * *****************************************************/
        private string _uiThreadName = "Remember to change the name in the class extending CommGalvoZoPlugIn ";

        /// <summary>
        /// Bumps the plug-in type's instance counter, builds the network engine, and starts the UI
        /// thread. It then blocks until that thread has created the form, so plugInForm is never
        /// null once the constructor returns.
        /// </summary>
        public CommGalvoZoPlugIn(string name)
        {
            ((CommGalvoZoPlugInInfo)getPlugInInfo()).activePlugInInstancesCounter++;

            // Cleared before the thread starts, so the wait loop below depends only on this
            // instance's UI thread.
            _bUICreated = false;
            _bDeferProfileChangedCurruptedFiring = false;

            // The engine takes the plug-in name, and its catalog path comes from the plug-in type
            // info returned by getPlugInInfo.
            _loomNetworkEngine = new EngineBasedLoomNetworkDevice(name);
            _loomNetworkEngine.CatalogPath = plugInType.CatalogPath;

            // Created before the UI thread starts because _uiMainLoop waits on it right after
            // creating the form.
            _waitForShowCallSem = new ManualResetEvent(false);

            /* Start lasting threads*/
            _uiThread = new Thread(new ThreadStart(_uiMainLoop));
            // Windows Forms needs a single-threaded apartment on the thread that owns the form and
            // runs Application.Run.
            _uiThread.ApartmentState = ApartmentState.STA;
            _uiThread.Start();

            /* Wait for requested init to be done*/
            while (!_bUICreated)
            {
                // Pumps the calling thread's own message queue while polling every 100 ms for the
                // UI thread to report that the form exists.
                Application.DoEvents();
                Thread.Sleep(100);
            }
        }


        /// <summary>
        /// Exposes the engine through its interface. The reachability checks in reloadProfile and
        /// downloadGWFirmware go through this property.
        /// </summary>
        public JALBERIO.Network.LON.ILonNetworkDeviceEngine networkEngine
        {
            get
            { return _loomNetworkEngine; }
        }


        /// <summary>
        /// Acts only while a long operation is running: it aborts the current application
        /// downloader, if any, and disposes the network engine. It does not clear
        /// _bLongOperationRunning; that is left to the operation's end handling.
        /// </summary>
        public void AbortAll()
        {
            if (_bLongOperationRunning)
            {
                if (_apdDownloader!=null)
                    _apdDownloader.abort();

                if (_loomNetworkEngine!=null)
                    _loomNetworkEngine.Dispose();

            }
        }

        /// <summary>
        /// Reads files from the device into uploadFolder while holding the operation flag and
        /// exclusive mode on the engine. It throws NotSupportedException if another operation runs.
        /// It returns SUCCESS when every requested file was read (and also for an empty list), or
        /// else the first failing result.
        /// </summary>
        public LongOperationResult UploadFileSystem(string uploadFolder)
        {
            lock (this)
            {
                if (_bLongOperationRunning)
                    throw new NotSupportedException("cannot run now");

                _bLongOperationRunning = true;
            }
            // Entered after the flag is claimed, so no other long operation can enter exclusive
            // mode in between. The finally block below always leaves it again.
            _exclusiveModeKey = this._loomNetworkEngine.EnterExclusiveMode();

            LongOperationResult opRes = (LongOperationResult)(-1);

            
            try
            {
                /* Retrieve fileCount and for each file call file upload */
                LoomNetworkDevice tmpLonDev = new LoomNetworkDevice(this._loomNetworkEngine.neuronID);

                // A subclass may narrow the set of files. Null means every file the device lists.
                int[] toBeUploadedFileIDs = GetToBeUploadedFileIDs();

                if (toBeUploadedFileIDs == null)
                {
                    // Builds the default list from the device's file table in index order.
                    // Example: filesCount 3 with IDs 5, 9, 2 gives {5, 9, 2}.
                    toBeUploadedFileIDs = new int[tmpLonDev.filesCount];
                    for (int i = 0; i < toBeUploadedFileIDs.Length; i++ )
                        toBeUploadedFileIDs[i] = tmpLonDev.getFileID(i);
                }

                // Stays SUCCESS when the list is empty, because the loop body never runs.
                opRes = LongOperationResult.SUCCESS;

                for (int fileIdx=0; fileIdx<toBeUploadedFileIDs.Length; fileIdx++)
                {
                    int fileID = toBeUploadedFileIDs[fileIdx];
                    // uploadFile is given the device's index of fileID, so the file read is the
                    // one whose ID names the output file, whatever the array's order.
                    byte[] fileContent = null;
                    // Remains the result if no device index has this ID, which stops the loop at
                    // this file.
                    opRes = LongOperationResult.FAILED_OTHER;
                    for (int devIdx = 0; devIdx < tmpLonDev.filesCount; devIdx++)
                    {
                        if (tmpLonDev.getFileID(devIdx) == fileID)
                        {
                            opRes = uploadFile(devIdx, tmpLonDev, out fileContent);
                            break;
                        }
                    }

                    if (opRes != LongOperationResult.SUCCESS)
                    {
                        break;
                    }

                    // Example: file ID 9 becomes "FILE_ID_9.bin" inside uploadFolder. File.Create
                    // replaces any existing file with that name.
                    string fileName = Path.Combine(uploadFolder, "FILE_ID_"+fileID.ToString()+".bin");

                    var fstrm = File.Create(fileName);
                    fstrm.Write(fileContent,0, fileContent.Length);
                    fstrm.Close();
                }

                tmpLonDev.Dispose();
            }
            finally
            {
                // Runs even when a read or file write throws, so exclusive mode is left and the
                // operation flag is released in every case.
                this._loomNetworkEngine.ExitExclusiveMode(_exclusiveModeKey);

                _bLongOperationRunning = false;
            }

            return opRes;
        }

        /// <summary>
        /// Overriden by subclasses with internal knowledge, default implementation return all files
        /// </summary>
        /// <returns></returns>
        protected virtual int[] GetToBeUploadedFileIDs()
        {
            // Null tells UploadFileSystem to upload every file on the device.
            return null;
        }

        /// <summary>
        /// DownloadFileSystem - download a filesystem image to the device (to be overriden by sub class)
        /// </summary>
        /// <param name="downloadFolder">path to a folder where a binary file named $UCPT.BIN exists, downloaded file system is composed by this file only</param>
        public virtual void DownloadFileSystem(string downloadFolder)
        {
            throw new NotSupportedException("DownloadFileSystem must be overriden in order to support this function");
        }

        /// <summary>
        /// Claims the operation flag under the lock and rejects a remote caller while the form is
        /// shown. It announces the start, enters exclusive mode and runs a new downloader. In
        /// synchronous mode it returns COMPLETED or FAILED. In asynchronous mode it returns
        /// STARTED, and asynchDownloadResult finishes the work later.
        /// </summary>
        public DownloadResult downloadApplication(string applicationFileName, int clientID, bool bSynchronous)
        {
            DownloadResult lastDlRes = DownloadResult.STARTED;

            lock (this)
            {
                if (_bLongOperationRunning)
                    return DownloadResult.FAILED_OPERATION_ALREADY_RUNNING;

                _bLongOperationRunning = true;
            }


            // A remote request is turned away while the local form is visible. The else branch at
            // the end then releases the flag claimed above.
            if (clientID == REMOTE_CLIENT && plugInForm.Visible)
                lastDlRes = DownloadResult.FAILED_OPERATION_ALREADY_RUNNING;

            if (lastDlRes == DownloadResult.STARTED)
            {
                // Listeners get PROFILE_CHANGING and then DOWNLOAD_PROGRESS. The DOWNLOAD_PROGRESS
                // branch of fireEvents raises only lonPlugInEvent, so the text passed here does
                // not reach any listener.
                fireEvents(LonPlugInOperationStatus.PROFILE_CHANGING, 0, STR_DEVICE_PROFILE_CHANGING);
                fireEvents(LonPlugInOperationStatus.DOWNLOAD_PROGRESS, 0, STR_APP_DOWNLOAD_START);

                _exclusiveModeKey = this._loomNetworkEngine.EnterExclusiveMode();

                _apdDownloader = createApplicationDownloader();
                _apdDownloader.applicationFileName = applicationFileName;
                _apdDownloader.networkDevice = this._loomNetworkEngine.loomDevice;  // we call directly the loomDevice

                // Downloader progress goes through the fireEvents overload that matches
                // LongOperationProgressUpdate. sendEndOfDownloadMessages unsubscribes it.
                _apdDownloader.progress += new JALBERIO.Common.LongOperationProgressUpdate(fireEvents);

                if (!bSynchronous)
                {
                    // The result handler is attached only for asynchronous downloads.
                    // asynchDownloadResult detaches it when it runs.
                    _apdDownloader.result += new LongOperationExecutionResult(asynchDownloadResult);
                }
                
                // We then set BlockingMode to true/false.
                _apdDownloader.BlockingDownload = bSynchronous;
                // In blocking mode this returns the final status used below. In non-blocking mode
                // the returned value is not used, and the outcome arrives through the result
                // event.
                LonPlugInOperationStatus reloadProfileOperationStatus = _apdDownloader.download();

                // The end handling leaves exclusive mode, fires the completion events and clears
                // the operation flag.
                if (bSynchronous)
                    lastDlRes = sendEndOfDownloadMessages(reloadProfileOperationStatus);
            }
            else
                _bLongOperationRunning = false;

            return lastDlRes;
        }

        /// <summary>
        /// Reloads the device profile. Busy, remote-while-visible and unreachable-device cases
        /// return before the flag is claimed, so nothing has to be undone for them. In synchronous
        /// mode it returns the engine's result; in asynchronous mode it returns IN_PROGRESS.
        /// </summary>
        public LongOperationResult reloadProfile(int clientID, bool bSynchronous)
        {
            LongOperationResult profileReloadRes = LongOperationResult.FAILED_OTHER;
            lock (this)
            {
                if (_bLongOperationRunning)
                    return LongOperationResult.FAILED_ANOTHER_OPERATION_IN_PROGRESS; 
                
                if (clientID == REMOTE_CLIENT && plugInForm.Visible)
                    return LongOperationResult.FAILED_ANOTHER_OPERATION_IN_PROGRESS; 
                
                // The reachability check runs inside lock(this), so other operations and the
                // Synchronized event accessors wait for it to finish.
                if (!this.networkEngine.blockingIsReachable()) 
                    return (LongOperationResult)(-1);

                _bLongOperationRunning = true;
            }

            fireEvents(LonPlugInOperationStatus.PROFILE_CHANGING, 0, STR_DEVICE_PROFILE_CHANGING);
            fireEvents(LonPlugInOperationStatus.DOWNLOAD_PROGRESS, 0, STR_FW_DOWNLOAD_STARTED);

            _exclusiveModeKey = this._loomNetworkEngine.EnterExclusiveMode();
            
            LongOperationProgressUpdate progressUpdate = new LongOperationProgressUpdate(fireEvents);

            if (bSynchronous)
            {
                // Blocks until the engine finishes. sendEndOfProfileReloadMessages then leaves
                // exclusive mode and clears the flag before this method returns.
                profileReloadRes = this._loomNetworkEngine.reloadProfile(progressUpdate, _exclusiveModeKey);
                sendEndOfProfileReloadMessages(profileReloadRes);
            }
            else
            {
                // In asynchronous mode the method returns EXECUTING at once. The real outcome
                // arrives through _asynchReloadProfile_result.
                LongOperationObserver observer = new LongOperationObserver(progressUpdate, new AsynchRequestEvent(_asynchReloadProfile_result));
                
                // The observer sends progress to fireEvents and sends completion to
                // _asynchReloadProfile_result, which runs the same end handling as the synchronous
                // path.
                this._loomNetworkEngine.asynchExplore(observer,_exclusiveModeKey);
                profileReloadRes = LongOperationResult.IN_PROGRESS;
            }

            return profileReloadRes;
        }

        /// <summary>
        /// Downloads gateway firmware. It refuses a busy plug-in with
        /// FAILED_OPERATION_ALREADY_RUNNING, and refuses a remote caller while the form is visible.
        /// An unreachable device gives FAILED_NO_DEVICE_FOUND, and both refusals release the flag
        /// again. Otherwise the result is COMPLETED or FAILED when synchronous, or STARTED when
        /// asynchronous.
        /// </summary>
        public DownloadResult downloadGWFirmware(string gwFirmwareFilename, int clientID, bool bSynchronous)
        {
            DownloadResult lastDlRes = DownloadResult.STARTED;
            lock (this)
            {
                if (_bLongOperationRunning)
                    return DownloadResult.FAILED_OPERATION_ALREADY_RUNNING; 

                _bLongOperationRunning = true;
            }

            if (clientID == REMOTE_CLIENT && plugInForm.Visible)
                lastDlRes = DownloadResult.FAILED_OPERATION_ALREADY_RUNNING;

            // This check runs even after the visibility check has already refused the request. In
            // that case FAILED_NO_DEVICE_FOUND replaces the earlier result when the device is
            // unreachable.
            if (!this.networkEngine.blockingIsReachable())
                lastDlRes =DownloadResult.FAILED_NO_DEVICE_FOUND;

            if (lastDlRes == DownloadResult.STARTED)
            {
                fireEvents(LonPlugInOperationStatus.PROFILE_CHANGING, 0, STR_DEVICE_PROFILE_CHANGING);
                fireEvents(LonPlugInOperationStatus.DOWNLOAD_PROGRESS, 0, STR_FW_DOWNLOAD_STARTED);

                _exclusiveModeKey = this._loomNetworkEngine.EnterExclusiveMode();

                LongOperationProgressUpdate progressHandler = new LongOperationProgressUpdate(fireEvents);

                if (bSynchronous)
                {
                    // The blocking firmware download runs under the exclusive key. Its result
                    // decides whether the profile is reported as changed or corrupted.
                    LongOperationResult nxeDwnl = this._loomNetworkEngine.blockingDownloadNXE(progressHandler,gwFirmwareFilename, _exclusiveModeKey);
                    lastDlRes = sendEndOfFWDownloadMessages(nxeDwnl);
                }
                else
                {
                    LongOperationObserver observer = new LongOperationObserver(progressHandler, new AsynchRequestEvent(_asynchDownloadNXE_result));
                    // Returns at once. _asynchDownloadNXE_result receives the outcome and runs
                    // sendEndOfFWDownloadMessages.
                    this._loomNetworkEngine.asynchDownloadNXE(observer, gwFirmwareFilename, _exclusiveModeKey);
                    lastDlRes = DownloadResult.STARTED;
                }
            }
            else
                _bLongOperationRunning = false; 

            return lastDlRes;
        }


        /// <summary>
        /// A non-SUCCESS opStatus is the outcome. When the request itself succeeded,
        /// eventParameters carries the download's own result. Example: opStatus SUCCESS with
        /// eventParameters FAILED_OTHER reports FAILED.
        /// </summary>
        void _asynchDownloadNXE_result(object sender, long requestID, LongOperationResult opStatus, object eventParameters)
        {
            if (opStatus != LongOperationResult.SUCCESS)
                sendEndOfFWDownloadMessages(opStatus);
            else
                sendEndOfFWDownloadMessages((LongOperationResult)eventParameters);
        }

        /// <summary>
        /// Same outcome rule as the firmware callback. The chosen result goes to
        /// sendEndOfProfileReloadMessages, which maps SUCCESS to PROFILE_CHANGED and anything else
        /// to PROFILE_CORRUPTED.
        /// </summary>
        void _asynchReloadProfile_result(object sender, long requestID, LongOperationResult opStatus, object eventParameters)
        {
            if (opStatus != LongOperationResult.SUCCESS)
                sendEndOfProfileReloadMessages(opStatus);
            else
                sendEndOfProfileReloadMessages((LongOperationResult)eventParameters);
        }

        /// <summary>
        /// Null until attachToNID succeeds. It is also the device ID placed in every
        /// LonPlugInEventArgs.
        /// </summary>
        public string neuronID
        {
            get { return attachedDeviceNID; }
        
        }

        /// <summary>
        /// False while any long operation holds the flag, including while its end events are being
        /// fired.
        /// </summary>
        public bool canClose
        {
            get { return !_bLongOperationRunning; }
        }

        public bool operationRunning
        {
            get { return _bLongOperationRunning; }
        }

        /// <summary>
        /// Binds the plug-in to one device. A second call returns false and changes nothing.
        /// Example: uiThreadName "X" and ID "N" name the UI thread "X on N".
        /// </summary>
        public bool attachToNID(string neuronID)
        {
            if (this.attachedDeviceNID != null)
                return false;

            attachedDeviceNID = neuronID;

            _loomNetworkEngine.neuronID = neuronID;
            _uiThread.Name = _uiThreadName + " on " + neuronID;

            return true;
        }

        public event EventHandler lonPlugInEvent
        {
            // Synchronized accessors on an instance method lock this, the same monitor the long
            // operations use with lock(this).
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {lonPlugInEventListeners += value;}
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { lonPlugInEventListeners -= value; }
        }

        public event EventHandler progress
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { progressListeners += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { progressListeners -= value; }
        }

        /// <summary>
        /// Uses clientID 0, which equals REMOTE_CLIENT, and runs asynchronously, so it returns
        /// STARTED unless it is refused.
        /// </summary>
        public DownloadResult downloadApplication(string applicationFileName)
        {
            return downloadApplication(applicationFileName, 0, false);
        }

        /// <summary>
        /// Uses clientID 0 (REMOTE_CLIENT) and asynchronous mode, as the application download
        /// shorthand does.
        /// </summary>
        public DownloadResult downloadGWFirmware(string gwFirmwareFilename)
        {
            return downloadGWFirmware(gwFirmwareFilename, 0, false);
        }


        /// <summary>
        /// Read and written straight through to the network engine. The plug-in keeps no copy.
        /// </summary>
        public int MeasurementSystemIndex
        {
            get { return _loomNetworkEngine.MeasurementSystemIndex; }
            set { this._loomNetworkEngine.MeasurementSystemIndex = value; }
        }

        /// <summary>
        /// Builds a new Bitmap from the file path on each call, and returns null when getImagePath
        /// gives no path. The caller owns the returned image.
        /// </summary>
        public virtual System.Drawing.Image getImage(ImageType imgType)
        {
            string imgPath = getImagePath(imgType);
            if (imgPath != null)
                return new System.Drawing.Bitmap(imgPath);

            return null;
        }

        public void Dispose()
        {
            // The finalizer is suppressed first, so a Dispose that is only queued during Closed
            // firing is not followed by a finalizer run.
            GC.SuppressFinalize(this);

            Dispose(true);
        }

        /// <summary>
        /// Calls getPlugInInfo on every access, so it returns whatever the subclass supplies at
        /// that moment.
        /// </summary>
        public ILonPlugInInfo plugInType
        {
            get { return getPlugInInfo(); }
        }

        JALBERIO.PlugIns.IPlugInInfo JALBERIO.PlugIns.IPlugIn.plugInType
        {
            get { return getPlugInInfo(); }
        }

        /// <summary>
        /// The form is created on the UI thread, so other threads must marshal calls to it, as
        /// Windows Forms requires.
        /// </summary>
        public Form getMainForm()
        {
            return plugInForm;
        }

        /// <summary>
        /// Releases the UI thread into Application.Run and switches failure reporting to deferred
        /// mode until the form closes. The event stays signaled, so later calls change nothing
        /// more.
        /// </summary>
        public void Show()
        {
            try
            {
                if (plugInForm != null)
                {
                    /* Waiting for Show message ASAP */
                    _waitForShowCallSem.Set();
                    _bDeferProfileChangedCurruptedFiring = true;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Calls a method by name through reflection, searching public and non-public instance
        /// methods of the target's runtime type, and returns its result.
        /// </summary>
        object _invoker(object target, string methodName, object[] parameters)
        {
            return target.GetType().InvokeMember(methodName,
                              BindingFlags.InvokeMethod | BindingFlags.Public |
                              BindingFlags.Instance | BindingFlags.NonPublic, null, target, parameters);
        }

        /// <summary>
        /// Subscribers are relayed from the form's Closed event. The form is hooked when the first
        /// subscriber is added and unhooked when the last one is removed.
        /// </summary>
        public event EventHandler Closed
        {
            add
            {
                _formClosedListener += value;
                if (_formClosedListener.GetInvocationList().Length == 1)
                    plugInForm.Closed += new EventHandler(_plugInForm_Closed);
            }
            remove
            {
                if (_formClosedListener.GetInvocationList().Length == 1)
                    plugInForm.Closed -= new EventHandler(_plugInForm_Closed);

                _formClosedListener -= value;
            }
        }

        /// <summary>
        /// Calls each Closed subscriber separately with the plug-in as sender, and traces an
        /// exception instead of letting it stop the others. A Dispose requested by a subscriber is
        /// run once all have returned.
        /// </summary>
        void _plugInForm_Closed(object sender, EventArgs args)
        {
            if (_formClosedListener != null)
            {
                _bFiringClosedEvent = true;

                foreach (Delegate dl in _formClosedListener.GetInvocationList())
                {
                    try
                    {
                        dl.DynamicInvoke(new object[] { this, args });

                    }
                    catch (Exception e)
                    {
                        Trace.WriteLine("exception raisen in events" + e.Message);
                    }
                }

                _bFiringClosedEvent = false;

                if (_bDisposeQueued) 
                    Dispose();
            }
        }

        /// <summary>
        /// Postponed while Closed subscribers run, and idempotent after that. It closes the form
        /// unless the form's own close caused this call. With disposing true it also wakes the UI
        /// thread and disposes the engine. Each completed call lowers the plug-in type's instance
        /// counter.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_bFiringClosedEvent)
            {
                _bDisposeQueued = true;
                return;
            }
            
            if (disposed) return;

            disposed = true;

            System.Diagnostics.Trace.WriteLine("PlugIn disposed disposing="+ disposing);

            if (!bFormClosing)
            {
                if (plugInForm != null && !plugInForm.IsDisposed)
                {
                    plugInForm.Close();
                    plugInForm.Dispose();
                }
            }

            if (disposing)
            {
                if (_waitForShowCallSem != null)
                {
                    // Wakes a UI thread still waiting for Show. Because disposed is already true,
                    // that thread skips Application.Run and exits.
                    _waitForShowCallSem.Set();
                }
                
                _loomNetworkEngine.Dispose();
                _loomNetworkEngine = null;
            }

            ((CommGalvoZoPlugInInfo)getPlugInInfo()).activePlugInInstancesCounter--;
        }

        /// <summary>
        /// Prefix that attachToNID uses for the UI thread name. It must be set before attachToNID
        /// to take effect.
        /// </summary>
        protected string uiThreadName
        {
            set { _uiThreadName = value; }
        }

        /// <summary>
        /// Runs Dispose(false) and discards any exception, because an unhandled exception on the
        /// finalizer thread ends the process.
        /// </summary>
        ~CommGalvoZoPlugIn()
        {
            try
            {
                System.Diagnostics.Trace.WriteLine("Finalizing CommGalvoZoPlugIn base plugIn " + this);
                Dispose(false);
            }
            catch (Exception)
            { }
        }

        #region "Private methods"
        /// <summary>
        /// Runs on the UI thread. The form stays hidden until Application.Run shows it, and its
        /// Closed event is wired to plugInForm_Closed.
        /// </summary>
        private void _createUI()
        {
            plugInForm = createPlugInMainForm();
            plugInForm.Visible = false;
            plugInForm.Closed += new EventHandler(plugInForm_Closed);

            _bUICreated = true;
        }
  
        /// <summary>
        /// Detaches itself so a reused downloader cannot call back twice. The result object is
        /// expected to be a LonPlugInOperationStatus.
        /// </summary>
        private void asynchDownloadResult(object sender, LongOperationResult operationResult, object result)
        {
            _apdDownloader.result -= new LongOperationExecutionResult(asynchDownloadResult);

          
            sendEndOfDownloadMessages((LonPlugInOperationStatus)result);
        }

        /// <summary>
        /// On success it fires DOWNLOAD_COMPLETED then PROFILE_CHANGED. On failure it fires
        /// DOWNLOAD_FAILED and then the given status, either now or deferred until the form closes.
        /// </summary>
        private void sendEndOfLongOperationMessages(bool opOK, LonPlugInOperationStatus result)
        {
            if (opOK)
            {
                fireEvents(LonPlugInOperationStatus.DOWNLOAD_COMPLETED, 0, STR_DOWNLOAD_COMPLETED);
                fireEvents(LonPlugInOperationStatus.PROFILE_CHANGED, 0, STR_PROFILE_CHANGED);
            }
            else
            {
                fireEvents(LonPlugInOperationStatus.DOWNLOAD_FAILED, 0, STR_DOWNLOAD_FAILED);
                 var tmp = result;
                 // Example: after Show, a PROFILE_CORRUPTED outcome is stored and sent by
                 // plugInForm_Closed. Before Show it is fired at once.
                 if (!_bDeferProfileChangedCurruptedFiring)
                 {
                     fireEvents(tmp, 0, null);                            
                     _bNothingToBeFired = true;
                 }
                 else
                 {
                     _lastDownloadStatus = tmp;
                     _bNothingToBeFired = false;
                 }
            }
            // Cleared only after the events, so listeners still see the operation as running while
            // they handle them.
            _bLongOperationRunning = false;
        }

        /// <summary>
        /// Invalidates the engine's cache and leaves exclusive mode. Only DOWNLOAD_COMPLETED counts
        /// as success; any other status becomes FAILED and is forwarded as the failure status.
        /// </summary>
        private DownloadResult sendEndOfDownloadMessages(LonPlugInOperationStatus result)
        {
            _loomNetworkEngine.invalidateCachedData(_exclusiveModeKey);
            this._loomNetworkEngine.ExitExclusiveMode(_exclusiveModeKey);

            DownloadResult retVal;
            bool operationSucceded;

            if (result == LonPlugInOperationStatus.DOWNLOAD_COMPLETED)
            {
                operationSucceded = true;
                retVal = DownloadResult.COMPLETED;
            }
            else
            {
                operationSucceded = false;
                retVal = DownloadResult.FAILED;
            }

            // Removing a freshly created delegate works because delegates compare equal when their
            // target and method match.
            _apdDownloader.progress -= new LongOperationProgressUpdate(fireEvents);
            _apdDownloader = null;

            sendEndOfLongOperationMessages(operationSucceded, result);

            return retVal;
        }

        /// <summary>
        /// Leaves exclusive mode, then maps SUCCESS to PROFILE_CHANGED and any other result to
        /// PROFILE_CORRUPTED.
        /// </summary>
        void sendEndOfProfileReloadMessages(LongOperationResult operationResult)
        {
            this._loomNetworkEngine.ExitExclusiveMode(_exclusiveModeKey);

            var operationSucceded = operationResult == LongOperationResult.SUCCESS;
            var result = operationSucceded ? LonPlugInOperationStatus.PROFILE_CHANGED : LonPlugInOperationStatus.PROFILE_CORRUPTED;

            sendEndOfLongOperationMessages(operationSucceded, result);
        }

        /// <summary>
        /// Reads the whole file at a device index, from offset 0 for the device's reported size. It
        /// tries up to four times. With retries 3, failures pass 3, 2 and 1, and the fourth failure
        /// sees 0 and stops; the buffer comes from the last attempt.
        /// </summary>
        private LongOperationResult uploadFile(int index, LoomNetworkDevice dev, out byte[] buffer)
        {
            LongOperationResult opRes;

            int retries = 3;
            bool bRetry;

            do
            {
                opRes = dev.blockingRandomFTPRead(dev.getFileID(index), 0, dev.getFileSize(index), out buffer);

                if ((opRes != LongOperationResult.SUCCESS) && (retries-- > 0))
                    bRetry = true;
                else
                    bRetry = false;

            } while (bRetry);

            return opRes;
        }


        /// <summary>
        /// Invalidates the cache and reloads the profile under the still-held exclusive key,
        /// whether the download succeeded or not, before leaving exclusive mode. Non-SUCCESS
        /// results map to FAILED and PROFILE_CORRUPTED.
        /// </summary>
        private DownloadResult sendEndOfFWDownloadMessages(LongOperationResult operationResult)
        {
            _loomNetworkEngine.invalidateCachedData(_exclusiveModeKey);
            _loomNetworkEngine.reloadProfile(_exclusiveModeKey);

            this._loomNetworkEngine.ExitExclusiveMode(_exclusiveModeKey);

            DownloadResult retVal;
            bool operationSucceded;

            switch (operationResult)
            {
                case LongOperationResult.SUCCESS:
                    retVal = DownloadResult.COMPLETED;
                    operationSucceded = true;
                    break;
                default:
                    retVal = DownloadResult.FAILED;
                    operationSucceded = false;
                    break;
            }

            LonPlugInOperationStatus result = operationSucceded ? LonPlugInOperationStatus.PROFILE_CHANGED : LonPlugInOperationStatus.PROFILE_CORRUPTED;

            sendEndOfLongOperationMessages(operationSucceded, result);

            return retVal;
        }

        /// <summary>
        /// Body of the UI thread. It creates the form, waits for Show or Dispose, runs the form's
        /// message loop unless already disposed, and disposes the engine when the loop ends.
        /// </summary>
        void _uiMainLoop()
        {
            System.Diagnostics.Trace.WriteLine("uiMain Loop TID=" + System.Threading.Thread.CurrentThread.GetHashCode() + " type=" + System.Threading.Thread.CurrentThread.ApartmentState);

            _createUI();
            _bUICreated = true;

            /* Waiting for Show message before running the ui */
            _waitForShowCallSem.WaitOne();

            // Dispose may have signaled the wait instead of Show, in which case the form must not
            // be run.
            if (!disposed)
            {
                // Returns when the form closes, after plugInForm_Closed has already disposed the
                // plug-in.
                Application.Run(plugInForm);
            }

            // Null when Dispose(true) has already disposed and cleared the engine.
            if (_loomNetworkEngine != null)
                _loomNetworkEngine.Dispose();
        }

        /// <summary>
        /// Turns downloader and engine progress into progress events, sending the action text only
        /// when it changes. Example: ("Erase", 10) sends "Erase"; ("Erase", 20) sends null;
        /// ("Write", 30) sends "Write". It always returns 0.
        /// </summary>
        private int fireEvents(object sender, LongOperationProgressEventArgs newProgress)
        {
            if (newProgress.actionDescr != _lastActionDetails)
            {
                _lastActionDetails = newProgress.actionDescr;
                fireEvents(LonPlugInOperationStatus.INTERNAL_OPERATION_PROGRESS_UPDATE, newProgress.progress, _lastActionDetails);
            }
            else
            {
                fireEvents(LonPlugInOperationStatus.INTERNAL_OPERATION_PROGRESS_UPDATE, newProgress.progress, null);
            }
            return 0;
        }

        /// <summary>
        /// Sends an event to the right listeners with a null sender. DOWNLOAD_PROGRESS and the
        /// profile statuses go only to lonPlugInEvent. Progress updates go only to progress.
        /// Completed and failed go to both, and their progress value is -1.
        /// </summary>
        private void fireEvents(LonPlugInOperationStatus eventType, int eventInfo, string actionDescription)
        {
            LonPlugInEventArgs newEvent = new LonPlugInEventArgs(attachedDeviceNID, eventType, eventInfo);
            LonPlugInProgressEventArgs progressEvent;

            switch (eventType)
            {
                case LonPlugInOperationStatus.DOWNLOAD_PROGRESS:
                    Trace.WriteLine("Firing LON_Event" + eventType.ToString());
                    if (lonPlugInEventListeners != null)
                        lonPlugInEventListeners(null, newEvent);
                    break;
                case LonPlugInOperationStatus.INTERNAL_OPERATION_PROGRESS_UPDATE:
                    if (progressListeners != null)
                    {
                        progressEvent = new LonPlugInProgressEventArgs(eventInfo, actionDescription);
                        progressListeners(null, progressEvent);
                    }
                    break;
                case LonPlugInOperationStatus.DOWNLOAD_FAILED:
                    Trace.WriteLine("Firing LON_Event" + eventType.ToString());
                    if (lonPlugInEventListeners != null)
                        lonPlugInEventListeners(null, newEvent);

                    if (progressListeners != null)
                    {
                        progressEvent = new LonPlugInProgressEventArgs(eventInfo, actionDescription);                       
                        progressEvent.progress = -1;
                        progressListeners(null, progressEvent);
                    }
                    break;
                case LonPlugInOperationStatus.DOWNLOAD_COMPLETED:
                    Trace.WriteLine("Firing LON_Event" + eventType.ToString());
                    if (lonPlugInEventListeners != null)
                        lonPlugInEventListeners(null, newEvent);

                    if (progressListeners != null)
                    {
                        progressEvent = new LonPlugInProgressEventArgs(eventInfo, actionDescription);
                        progressEvent.progress = -1;
                        progressListeners(null, progressEvent);
                    }
                    break;
                case LonPlugInOperationStatus.PROFILE_CHANGING:
                case LonPlugInOperationStatus.PROFILE_CORRUPTED:
                case LonPlugInOperationStatus.PROFILE_CHANGED:
                case LonPlugInOperationStatus.APP_INFO_UPDATED:
                    Trace.WriteLine("Firing LON_Event" + eventType.ToString());
                    if (lonPlugInEventListeners != null)
                        lonPlugInEventListeners(null, newEvent);
                    break;
                default:
                    // Any status not listed above, for example one stored by a subclass, throws at
                    // the point it is fired.
                    throw new Exception("Unexpected event type");
            }

        }

        /// <summary>
        /// Fires the failure status deferred by Show, if any, marks the form as closing and
        /// disposes the plug-in. It returns early when the plug-in's own Dispose closed the form.
        /// </summary>
        private void plugInForm_Closed(object sender, EventArgs e)
        {
            if (disposed)
                return;

            if (_bDeferProfileChangedCurruptedFiring && !_bNothingToBeFired)
            {
                fireEvents(_lastDownloadStatus, 0, null);
                _bNothingToBeFired = true;
            }

            bFormClosing = true;

            Dispose();
        }


        #endregion
        

    }

}
