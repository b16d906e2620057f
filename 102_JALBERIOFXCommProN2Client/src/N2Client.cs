/*
 * Acts as the client-side front end for an N2 network: it opens and closes serial interfaces,
 * scans for devices, keeps the list of known devices and the list of watched points, and passes
 * reads, writes, downloads, uploads and sub-net services to a set of manager objects. Every
 * manager is built on one shared N2NetworkServer and one shared Worker queue, so requests from all
 * of them are serialized through the same worker. Long operations are queued and finish later in
 * _worker_ResultEvent, which completes scans and downloads and then raises this client's events.
 * Whenever the device or watch list changes, polling is stopped, the list is handed to the polling
 * manager again, and polling is restarted.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using JALBERIO.FXCommProN2.Server;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Session;
using JALBERIO.FXCommProN2.Client.Firmware;
using JALBERIO.FXCommProN2.Plugin;
using ZetaCompressionLibrary;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client
{
    public class N2Client : IN2Client, IN2ClientPlugin
    {
        /// <summary>
        /// Passed as the retry count, not as a time, when OpenSubNet applies its temporary network
        /// parameters.
        /// </summary>
        private const int NULL_MODEM_REINIT_TIMEOUT = 5;
        /// <summary>
        /// Milliseconds; used as the ping timeout and as the pause between status reads after a
        /// null-modem download.
        /// </summary>
        private const int WAIT_TIME = 250;

        #region Members
        private N2NetworkServer _server;
        /// <summary>
        /// Devices known to the client; filled by scan conclusions and session loads, and shared by
        /// reference with the polling manager through SetPolledDevicesList.
        /// </summary>
        private List<IN2Device> _devicesList;
        /// <summary>
        /// Points being watched; shared by reference with the polling manager, so any change must
        /// be followed by SetWatchList and a polling restart.
        /// </summary>
        private List<ICommProN2Point> _watchList;

        private string _currentApplicationFileName;
        private string _currentFirmwareFileName;

        private Worker _worker;

        private N2DeviceFactory _deviceFactory;
        private N2ConnectionManager _connectionManager;
        private N2PollingManager _pollingManager;
        private N2ServiceManager _serviceManager;
        private N2PointManager _pointManager;
        private N2ServicesManager _sevicesManager;

        /// <summary>
        /// Set only after a successful Connect and reused by ReDial; stays null until then.
        /// </summary>
        private string _LastSelectedConnectionNum;
        /// <summary>
        /// Device whose SkinEvent this client currently handles; replaced by SetSkinnedDevice.
        /// </summary>
        private IN2Device _skinnedDevice;
        /// <summary>
        /// Master recorded by AddSubNetDevice; _ScanSubNetProcedureConclusion reads its DeviceInfos
        /// and address, and the ScanSubNet result path skips device building while it is null.
        /// </summary>
        private IFxMasterDevice _MasterDevice;
        #endregion

        #region Constructors
        /// <summary>
        /// Builds the shared server and worker first, so each manager gets the same instances. The
        /// worker handlers are attached before any request can be queued. compFilePath goes only to
        /// the service manager. The session manager receives this client and raises LoadDevices and
        /// RemoveDevices, which fill or clear _devicesList directly.
        /// </summary>
        public N2Client(string compFilePath, bool appCompatibilityEnabled)
        {
            _server                      = new N2NetworkServer();
            _worker                      = new Worker();
            _worker.ResultEvent         += new Worker.ResultEventHandler(_worker_ResultEvent);
            _worker.ProgressBarEvent    += new Worker.ProgressBarEventHandler(_worker_ProgressBarEvent);
            _appCompatibilityEnabled     = appCompatibilityEnabled;

            _connectionManager = new N2ConnectionManager(_server, _worker);
            _serviceManager    = new N2ServiceManager(_server, _worker, compFilePath);
            _pollingManager    = new N2PollingManager(_server, _worker);
            _pointManager      = new N2PointManager(_server, _worker);
            _deviceFactory     = new N2DeviceFactory(_worker);
            _sevicesManager    = new N2ServicesManager(_server, _worker);

            // 255 and 1785 are only starting capacities; both lists grow past them.
            _devicesList       = new List<IN2Device>(255);
            _watchList         = new List<ICommProN2Point>(1785);

            _sessionManager                 = new SessionManager(this, _connectionManager, _worker, _pollingManager);
            _sessionManager.LoadDevices    += new EventHandler<SessMgrLoadDevicesEventArgs>(SessionManager_LoadDevices);
            _sessionManager.RemoveDevices  += new EventHandler<EventArgs>(SessionManager_RemoveDevices);
        }
        #endregion


        #region Session Methods
        /// <summary>
        /// Returns whatever list the connection manager builds; NetworkInterfaces wraps this same
        /// call.
        /// </summary>
        public List<IN2NetworkInterface> GetNetworkInterfaces()
        {
            return _connectionManager.Interfaces();
        }

        /// <summary>
        /// Opens the port through the connection manager. A non-zero result becomes a
        /// NetworkException. After a successful open, every opened interface's value provider is
        /// handed to the device factory, so when several are open the last one in the server's list
        /// wins.
        /// </summary>
        public void Open(IN2NetworkInterface COMPort, ConnectionType ConnectionType, eBaudRate BaudRate)
        {
            // Drops the first nine characters of the enum member's name and parses the remainder
            // as the integer baud rate. This relies on every eBaudRate member being a
            // nine-character prefix followed only by digits; any other name makes Convert.ToInt32
            // throw FormatException.
            string strBaudRate = BaudRate.ToString().Substring(9, BaudRate.ToString().Length - 9);
            int intBaudRate = Convert.ToInt32(strBaudRate); //to remove the prefix from the enumeration member

            int result = _connectionManager.Open(COMPort, ConnectionType, intBaudRate);
            if (result != 0)
                throw new NetworkException(eNetworkError.KEY_NET_ERROR_FAIL_OPEN_PORT);
            
            foreach (IN2NetworkInterface eachNetIface in _server.NetworkInterfaces)
            {
                 if (eachNetIface.IsOpened)
                     _deviceFactory.SetValueProvider(eachNetIface.CommProN2ValueProvider);
            }
        }

        /// <summary>
        /// Tears down everything bound to the port. It first clears queued worker requests and
        /// cancels the one running. It then closes the port and throws before touching any list if
        /// that fails. Next it stops polling, removes all devices and watches, and finally restarts
        /// polling on the now-empty lists.
        /// </summary>
        public void Close(IN2NetworkInterface COMPort, ConnectionType connType)
        {
            if (_worker.HasRequestsPending)
            {
                _worker.ClearQueue();
                if (_worker.IsBusy)
                    _worker.Cancel();
            }

            int result = _connectionManager.Close(COMPort, connType);
            if (result != 0)
            {
                throw new NetworkException(eNetworkError.KEY_NET_ERROR_FAIL_CLOSE_PORT);
            }

            // Remove devices and stop polling
            _pollingManager.StopDevicesPolling();
            _pollingManager.StopWatchPolling();

            // Copies the devices first, because RemoveDevice removes from _devicesList; removing
            // while indexing the live list would skip every other entry.
            List<IN2Device> tmpDeviceList = new List<IN2Device>();

            for (int i = 0; i < _devicesList.Count; i++)
            {
                tmpDeviceList.Add(_devicesList[i]);
            }

            // Each RemoveDevice call also stops and restarts device polling, so polling is briefly
            // running again between removals.
            for (int i = 0; i < tmpDeviceList.Count; i++)
            {
                RemoveDevice(tmpDeviceList[i]);
            }
            
            // Remove watch points
            List<ICommProN2Point> tmpWatchList = new List<ICommProN2Point>();

            for (int i = 0; i < _watchList.Count; i++)
            {
                tmpWatchList.Add(_watchList[i]);
            }

            for (int i = 0; i < tmpWatchList.Count; i++)
            {
                RemoveWatch(tmpWatchList[i]);
            }
            
            // Start Polling;
            _pollingManager.SetPolledDevicesList(ref _devicesList);
            _pollingManager.SetWatchList(ref _watchList);

            _pollingManager.StartDevicesPolling();
            _pollingManager.StartWatchPolling();
        }

        /// <summary>
        /// Throws on failure and leaves the previous _LastSelectedConnectionNum unchanged; only a
        /// successful connect is remembered for ReDial.
        /// </summary>
        public void Connect(string connectionNumber)
        {
            bool result = _connectionManager.Connect(connectionNumber);
            if (!result)
                throw new NetworkException(eNetworkError.KEY_NET_ERROR_FAIL_CONNECT);            

            _LastSelectedConnectionNum = connectionNumber;
        }

        /// <summary>
        /// Failure is reported as a NetworkException rather than a return value; the remembered
        /// connection number is kept.
        /// </summary>
        public void Disconnect(IN2NetworkInterface COMPort)
        {
            bool result = _connectionManager.Disconnect(COMPort);
            if (!result)  
                throw new NetworkException(eNetworkError.KEY_NET_ERROR_FAIL_DISCONNECT);
        }

        /// <summary>
        /// Public entry point: the values are stored as the user's settings, so
        /// _RestoreNetworkParametersSetByUser can bring them back after a sub-net session changes
        /// them temporarily.
        /// </summary>
        public void SetNetworkParameters(NetworkTimeout TimeoutMultiplier, int NumberOfRetries)
        {
            _SetNetworkParameters(TimeoutMultiplier, NumberOfRetries , true);
        }

        /// <summary>
        /// Retries the last successful Connect. It returns false without trying when no interface
        /// is current or Connect never succeeded, and it turns any exception from Connect into
        /// false.
        /// </summary>
        public bool ReDial() 
        {
            if (_connectionManager.CurrentN2NetworkInterface == null ||
                _LastSelectedConnectionNum == null)
            {
                return false;
            }
            else
            {
                try
                {
                    Connect(_LastSelectedConnectionNum);
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }

        public ConnectionType ConnectionType
        {
            get
            {
                return _connectionManager.ConnectionType;
            }
        }

        public IN2NetworkInterface CurrentN2NetworkInterface
        {
            get
            {

                return _connectionManager.CurrentN2NetworkInterface;
            }
        }
        #endregion

        #region Device Methods
        /// <summary>
        /// Compares against each device's N2Address as a decimal string, e.g. address 12 matches
        /// "12". A new address is delegated to the range overload with start equal to stop, so both
        /// overloads share one scan path.
        /// </summary>
        public void AddDevice(int address, IN2NetworkInterface iface)
        {
            bool bDeviceAlreadyInList = false;
            string strSearchDeviceAddress = address.ToString();

            foreach (IN2Device eachDevice in _devicesList)
            {
                if (eachDevice.N2Address == strSearchDeviceAddress)
                    bDeviceAlreadyInList = true;
            }

            if (!bDeviceAlreadyInList)
            {
                this.AddDevice (address, address, iface);
            }
        }

        /// <summary>
        /// Collects every address in the inclusive range that is not yet in _devicesList and asks
        /// the connection manager to scan only those. For example, with devices 3 and 5 known, a
        /// range of 2 to 6 scans 2, 4 and 6. Devices are not added here; they are added in
        /// _ScanProcedureConclusion when the worker reports a completed, successful Scan. If start
        /// is greater than stop, or every address is known, nothing is scanned.
        /// </summary>
        public void AddDevice(int startAddress, int stopAddress, IN2NetworkInterface iface)
        {
            List<int> listScannedDeviceAddresses = new List<int>();
            bool bDeviceAlreadyInList = false; 

            // Scan the specified device range on specified netIface
            for (int deviceAddress = startAddress; deviceAddress <= stopAddress; deviceAddress++)
            {
                foreach (IN2Device eachDevice in _devicesList)
                {
                    if (eachDevice.N2Address == deviceAddress.ToString())
                        bDeviceAlreadyInList = true;
                }
                if (!bDeviceAlreadyInList)
                {
                    listScannedDeviceAddresses.Add(deviceAddress);
                }
                // Reset for the next address; without it, one known address would suppress every
                // later address in the range.
                bDeviceAlreadyInList = false;
            }

            if (listScannedDeviceAddresses.Count > 0)
            {
                _connectionManager.Scan(listScannedDeviceAddresses, iface);
            }
        }

        /// <summary>
        /// Scans nothing when the address list is empty, and then leaves _MasterDevice unchanged.
        /// Otherwise the master is recorded after the scan request, because the sub-net scan
        /// conclusion needs its DeviceInfos to classify each found device.
        /// </summary>
        public void AddSubNetDevice(IFxMasterDevice masterDev, List<KeyValuePair<int, bool>> AddressesList, IN2NetworkInterface iface)
        {
            if (AddressesList.Count > 0)
            {
                _connectionManager.ScanSubNet(masterDev, AddressesList, iface);
                _MasterDevice = masterDev;
            }
        }

        /// <summary>
        /// Does nothing for devices not in the list. Otherwise the underlying network device is
        /// detached from every opened interface; this requires the device to be an N2Device. The
        /// device is then dropped and device polling is restarted with the shortened list.
        /// </summary>
        public void RemoveDevice(IN2Device device)
        {
            if (_devicesList.Contains(device))
            {
                //remove from network
                foreach (IN2NetworkInterface eachNetworkInterface in _server.NetworkInterfaces)
                {
                    if (eachNetworkInterface.IsOpened)
                        eachNetworkInterface.RemoveDevice(((N2Device)device).N2NetworkDevice);
                }
                _devicesList.Remove(device);

                // Stop polling
                _pollingManager.StopDevicesPolling();
                _pollingManager.SetPolledDevicesList(ref _devicesList);
                _pollingManager.StartDevicesPolling();
            }
        }

        /// <summary>
        /// Only forwards the rate; its units and range are decided by the polling manager.
        /// </summary>
        public void SetDevicePollingRate(Double PollingRate)
        {
            _pollingManager.SetDevicePollingRate(PollingRate);
        }

        public void StartDevicesPolling()
        {
            _pollingManager.StartDevicesPolling();
        }

        public void StopDevicesPolling()
        {
            _pollingManager.StopDevicesPolling();
        }

        /// <summary>
        /// Forwards a single status read to the polling manager instead of waiting for the next
        /// polling cycle.
        /// </summary>
        public void ReadDeviceStatus(IN2Device device)
        {
            _pollingManager.ReadDeviceStatus(device);
        }
        #endregion

        #region Firmware/Application Methods
        /// <summary>
        /// Records the file name and removes the watches on the target devices' points before the
        /// download is queued. The download's end is handled later by the FirmwareDownload branches
        /// of _worker_ResultEvent.
        /// </summary>
        public bool DownloadFirmware(List<IN2Device> devices, string firmwareFileName, bool bootProtected)
        {
            _currentFirmwareFileName = firmwareFileName;
            _RemoveWatchedPoints(devices);
            return _serviceManager.DownloadFirmware(devices, firmwareFileName, bootProtected);
        }

        /// <summary>
        /// Records the first Firmware entry's file name, or an empty string if the list has none,
        /// then hands the whole list to the service manager. Watches are not removed by this
        /// overload.
        /// </summary>
        public bool DownloadFirmware(List<IN2Device> devices, List<KeyValuePair<eJalberioFileTypeID,sSelectedFile>> fileList)
        {
            _currentFirmwareFileName = string.Empty;

            foreach (KeyValuePair<eJalberioFileTypeID, sSelectedFile> pair in fileList)
            {
                if (pair.Key == eJalberioFileTypeID.Firmware)
                {
                    _currentFirmwareFileName = pair.Value.fileName;
                    break;
                }
            }

            return _serviceManager.DownloadFirmware(devices, fileList);
        }

        /// <summary>
        /// Set once in the constructor; decides whether compatibility checks run and what the
        /// download methods pass on.
        /// </summary>
        public bool AppCompatibilityCheckEnabled
        {
            get
            {
                return _appCompatibilityEnabled;
            }
        }

        /// <summary>
        /// When checking is disabled, every application is reported Compatible without asking the
        /// service manager.
        /// </summary>
        public JALBERIO.CommPro.Compatibility.AppCompatibleState CheckApplicationCompatibility(IN2Device device,string appFilePath)
        {
            if(_appCompatibilityEnabled == true)
                return _serviceManager.CheckApplicationCompatibility(device, appFilePath);
            else
                return JALBERIO.CommPro.Compatibility.AppCompatibleState.Compatible;
        }
       
        /// <summary>
        /// Passes the inverse of the compatibility flag as the service manager's last argument.
        /// </summary>
        public bool DownloadApplication(List<IN2Device> devices, string ApplicationFileName)
        {
            _currentApplicationFileName = ApplicationFileName;
            _RemoveWatchedPoints(devices);
            return _serviceManager.DownloadApplication(devices, ApplicationFileName, !_appCompatibilityEnabled);
        }

        /// <summary>
        /// Uses the first Application entry's path as the current file name, or an empty string
        /// when there is none; watches are not removed here.
        /// </summary>
        public bool DownloadApplication(List<IN2Device> devices, List<KeyValuePair<eJalberioFileTypeID, string>> ListOfFilesToDownload)
        {
            _currentApplicationFileName = "";

            foreach (KeyValuePair<eJalberioFileTypeID, string> pair in ListOfFilesToDownload)
            {
                if (pair.Key == eJalberioFileTypeID.Application)
                {
                    _currentApplicationFileName = pair.Value;
                    break;
                }
            }
            return _serviceManager.DownloadApplication(devices,ListOfFilesToDownload, !_appCompatibilityEnabled);
        }

        /// <summary>
        /// Only FxDevice instances can be uploaded from; any other device returns false without
        /// queuing anything.
        /// </summary>
        public bool UploadFile(IN2Device Device, eJalberioFileTypeID FileType, string UploadedFileName)
        {
            if (Device is FxDevice == false)
                return false;

            return _serviceManager.UploadApplication(Device, FileType, UploadedFileName);
        }
        #endregion

        #region CommProN2/N2 points Methods
        /// <summary>
        /// Plain reads always use priority 1, and writes, overrides and releases use priority 0;
        /// only template reads take the caller's priority.
        /// </summary>
        public bool ReadN2Point(List<ICommProN2Point> Points)
        {
            int priority = 1;
            return _ReadN2Point(Points, priority);
        }

        public bool ReadN2TemplatePoint(List<ICommProN2Point> Points, int Priority)
        {
            return _ReadN2TemplatePoint(Points, Priority);
        }

        public bool WriteN2Point(List<ICommProN2Point> Points, JALBERIO.Common.Types.IValue NewValue)
        {
            int priority = 0;
            return _WriteN2Point(Points, NewValue, priority);
        }

        public bool OverrideN2Point(List<ICommProN2Point> Points, JALBERIO.Common.Types.IValue NewValue)
        {
            int priority = 0;
            return _OverrideN2Point(Points, NewValue, priority);
        }

        public bool ReleaseN2Point(List<ICommProN2Point> Points)
        {
            int priority = 0;
            return _ReleaseN2Point(Points, priority);
        }

        /// <summary>
        /// Requires a GenericN2Point: the as-cast yields null for any other implementation, and the
        /// call then throws NullReferenceException.
        /// </summary>
        public void SetN2PointNetworkParameters(ICommProN2Point Point, int TimeoutMultiplier, int NumberOfRetries)
        {
            (Point as GenericN2Point).SetNetworkParameters(TimeoutMultiplier, NumberOfRetries);
        }


        /// <summary>
        /// Stops watch polling while the list changes. Points already watched are skipped, so
        /// adding one twice has no effect. New points are marked invalid until a poll fills them.
        /// The list is then re-handed and polling restarted. Every point must be a GenericN2Point.
        /// </summary>
        public void AddWatch(List<ICommProN2Point> newPoints)
        {
            _pollingManager.StopWatchPolling();

            foreach (ICommProN2Point eachPoint in newPoints)
            {
                if (!_watchList.Contains(eachPoint))
                {
                    _watchList.Add(eachPoint);
                    (eachPoint as GenericN2Point).IsValueValid = false;
                }
            }

            _pollingManager.SetWatchList(ref _watchList);
            _pollingManager.StartWatchPolling();
        }
        
        /// <summary>
        /// Clears the point's validity flag and drops queued worker requests keyed by the point's
        /// device address before removing it. Polling is restarted even when the point was not
        /// watched.
        /// </summary>
        public void RemoveWatch(ICommProN2Point point)
        {
            _pollingManager.StopWatchPolling();

            if (_watchList.Contains(point))
            {
                (point as GenericN2Point).IsValueValid = false;
                _worker.RemoveRequestByAddressKey(point.DeviceAddress);
                _watchList.Remove(point);
            }    
            _pollingManager.SetWatchList(ref _watchList);
            _pollingManager.StartWatchPolling();
        }

        /// <summary>
        /// Builds a new list without the device's points instead of removing in place. _watchList
        /// then refers to a new object, so SetWatchList must run before polling restarts or the
        /// polling manager would keep polling the old list.
        /// </summary>
        public void RemoveWatchByDevice(IN2Device Device)
        {
            List<ICommProN2Point> tempWatches = new List<ICommProN2Point>();

            _pollingManager.StopWatchPolling();

            for (Int32 i = 0; i < _watchList.Count; i++)
            {
                if (_watchList[i].DeviceAddress != Device.N2Address)
                {
                    tempWatches.Add(_watchList[i]);
                }
            }
            _watchList = tempWatches;
            _pollingManager.SetWatchList(ref _watchList);
            _pollingManager.StartWatchPolling();
        }        

        public void SetWatchPollingRate(ICommProN2Point point, double PollingRate)
        {
            (point as GenericN2Point).SetPollingRate(PollingRate);
        }

        /// <summary>
        /// Sets the point's polling rate to the fixed value 101000.
        /// </summary>
        public void EnableWatchPolling(ICommProN2Point point)
        {
            (point as GenericN2Point).SetPollingRate(101000);
        }

        /// <summary>
        /// Passes the point's current PollingRate multiplied by 1000 back to SetPollingRate.
        /// </summary>
        public void DisableWatchPolling(ICommProN2Point point)
        {
            Double OldPollingRate = (double)point.PollingRate * 1000;

            (point as GenericN2Point).SetPollingRate(OldPollingRate);
        }

        public void StartWatchPolling()
        {
            _pollingManager.StartWatchPolling();
        }
        
        public void StopWatchPolling()
        {
            _pollingManager.StopWatchPolling();
        }
        
        /// <summary>
        /// Returns the live list, not a copy; callers see later changes, and changes they make
        /// bypass the polling restart.
        /// </summary>
        public List<ICommProN2Point> WatchList
        {
            get { return _watchList; }           
        }
        #endregion

        #region Other methods
        /// <summary>
        /// Cancels the running worker request first. Download procedures then drop their queued
        /// download. Every other procedure type drops the queued requests at Write priority.
        /// </summary>
        public void AbortOperations(ProcedureType ProcedureToAbort)
        {
            _worker.Cancel();

            switch (ProcedureToAbort)
            {
                case ProcedureType.FirmwareDownload:                    
                    _worker.RemoveQueuedDownload();
                    break;

                case ProcedureType.ApplicationDownload:
                    _worker.RemoveQueuedDownload();
                    break;

                default:
                    _worker.RemoveRequestsByPriority((int)PollingPriority.Write);
                    break;
            }
        }

        /// <summary>
        /// Unlike AbortOperations, this cancels nothing already running and only cleans the queue.
        /// Procedure types without a case leave the queue untouched.
        /// </summary>
        public void FinalizeOperations(ProcedureType ProcedureToFinalize)
        {
            switch (ProcedureToFinalize)
            {
                case ProcedureType.FirmwareDownload:
                    _worker.RemoveQueuedDownload();
                    break;

                case ProcedureType.ApplicationDownload:
                    _worker.RemoveQueuedDownload();                 
                    break;

                case ProcedureType.ApplicationUpload:
                    _worker.RemoveRequestsByPriority((int)PollingPriority.Write);
                    break;
            }
        }

        /// <summary>
        /// Forwards the worker's own occupancy figure unchanged.
        /// </summary>
        public int WorkerOccupancyPercent
        {
            get
            {
                return _worker.OccupancyPercent;
            }
        }
        #endregion

        #region Worker
        /// <summary>
        /// Routes every worker result. Plugin requests go only to the plugin's WorkerResultEvent.
        /// Client requests are split by status and result: status and polling results are never
        /// raised. Scans and downloads are finished here before OperationResultEvent fires. Results
        /// whose status is neither Completed nor Cancelled raise nothing.
        /// </summary>
        private void _worker_ResultEvent(object sender, WorkerEventArgs wea)
        {
            //this is a custom plugint request, so notify the person that started first
            if (wea.ProcedureType == ProcedureType.GenericCustomPlugInType)
            {
                if (handlerWorkerResultEvent != null)
                    handlerWorkerResultEvent(sender, wea);
            }
            else
            {
                //this is a FxCommProN2 request :)
                if (wea.Status == ProcedureStatus.Completed && wea.Result == ProcedureResult.Success)
                {
                    // Completed and successful.
                    switch (wea.ProcedureType)
                    {
                        case ProcedureType.DeviceStatus:
                        case ProcedureType.DevicePolling:
                            break;

                        // Builds device objects for newly found devices and raises
                        // AddedDevicesEvent before the operation result is raised.
                        case ProcedureType.Scan:
                            _ScanProcedureConclusion();
                            if (handlerOperationResultEvent != null)
                                handlerOperationResultEvent(this, wea);
                            break;

                        case ProcedureType.ScanSubNet:
                            // Without a recorded master the device-building step is skipped, but
                            // the result is still raised.
                            if (_MasterDevice != null)
                                _ScanSubNetProcedureConclusion();
                            if (handlerOperationResultEvent != null)
                                handlerOperationResultEvent(this, wea);
                            break;

                        // Both download kinds end the same way: restore the link if needed, then
                        // restart device and watch polling, then report.
                        case ProcedureType.ApplicationDownload:
                        case ProcedureType.FirmwareDownload:
                            _DownloadProcedureConclusion(wea.Result);
                            StartDevicesPolling();
                            StartWatchPolling();
                            if (handlerOperationResultEvent != null)
                                handlerOperationResultEvent(this, wea);
                            break;

                        default:
                            if (handlerOperationResultEvent != null)
                                handlerOperationResultEvent(this, wea);
                            break;
                    }
                }
                else if (wea.Status == ProcedureStatus.Completed && wea.Result == ProcedureResult.Unsuccess)
                {
                    // Completed but unsuccessful: a failed Scan is not raised, unlike a successful
                    // one.
                    switch (wea.ProcedureType)
                    {
                        case ProcedureType.Scan:
                        case ProcedureType.DeviceStatus:
                        case ProcedureType.DevicePolling:
                            break;
                        case ProcedureType.ApplicationDownload:
                        case ProcedureType.FirmwareDownload:
                            // The conclusion step still runs on failure; for a null-modem link it
                            // only reconnects on success, while a dial-up link is reported Closed
                            // either way.
                            _DownloadProcedureConclusion(wea.Result);
                            StartDevicesPolling();
                            StartWatchPolling();
                            if (handlerOperationResultEvent != null)
                                handlerOperationResultEvent(this, wea);
                            break;

                        default:
                            if (handlerOperationResultEvent != null)
                                handlerOperationResultEvent(this, wea);
                            break;
                    }
                }
                else if (wea.Status == ProcedureStatus.Cancelled)
                {
                    // Cancelled requests.
                    switch (wea.ProcedureType)
                    {
                        case ProcedureType.Scan:
                        case ProcedureType.DeviceStatus:
                        case ProcedureType.DevicePolling:
                            break;
                        case ProcedureType.ApplicationDownload:
                        case ProcedureType.FirmwareDownload:
                            _DownloadProcedureConclusion(wea.Result);
                            StartDevicesPolling();
                            StartWatchPolling();
                            // The cancellation is raised once per opened interface whose first
                            // device is on RS485, or on a null modem and still connected. With no
                            // such interface nothing is raised. Each opened interface must hold at
                            // least one device because Devices[0] is read.
                            foreach (IN2NetworkInterface eachNetIface in _server.NetworkInterfaces)
                            {
                                if (eachNetIface.IsOpened)
                                {
                                    if (eachNetIface.Devices[0].PhysicalMedium == N2PhysicalMedium.N2oRS485)
                                    {
                                        if (handlerOperationResultEvent != null)
                                            handlerOperationResultEvent(this, wea);
                                    }
                                    if (eachNetIface.Devices[0].PhysicalMedium == N2PhysicalMedium.N2oNullModem)
                                    {
                                        if (eachNetIface.IsConnected)
                                        {
                                            if (handlerOperationResultEvent != null)
                                                handlerOperationResultEvent(this, wea);
                                        }
                                    }

                                }
                            }

                            break;
                        case ProcedureType.TrendUpload:
                            // Same reporting rule as a cancelled download, but without the
                            // conclusion step or the polling restart.
                            foreach (IN2NetworkInterface eachNetIface in _server.NetworkInterfaces)
                            {
                                if (eachNetIface.IsOpened)
                                {
                                    if (eachNetIface.Devices[0].PhysicalMedium == N2PhysicalMedium.N2oRS485)
                                    {
                                        if (handlerOperationResultEvent != null)
                                            handlerOperationResultEvent(this, wea);
                                    }
                                    if (eachNetIface.Devices[0].PhysicalMedium == N2PhysicalMedium.N2oNullModem)
                                    {
                                        if (eachNetIface.IsConnected)
                                        {
                                            if (handlerOperationResultEvent != null)
                                                handlerOperationResultEvent(this, wea);
                                        }
                                    }

                                }
                            }
                            break;
                        case ProcedureType.ScanSubNet:
                        default:
                            if (handlerOperationResultEvent != null)
                                handlerOperationResultEvent(this, wea);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Splits progress updates the same way as results: plugin requests go to
        /// WorkerProgressWorkEvent, and all others go to ProgressBarUpdateEvent with this client as
        /// sender.
        /// </summary>
        private void _worker_ProgressBarEvent(object sender, ProgressBarEventArgs pbea)
        {
            //this is a custom plugint request, so notify the person that started first
            if (pbea.Message == ProcedureType.GenericCustomPlugInType)
            {
                if (handlerWorkerProgressWorkEvent != null)
                    handlerWorkerProgressWorkEvent(sender, pbea);
            }
            //this is a FxCommProN2 request :)
            else 
            {
                if (handlerOperationProgressBarUpdateEvent != null)
                    handlerOperationProgressBarUpdateEvent(this, pbea);
            }
        }
        #endregion             

        #region Async Methods Event subscription
        /// <summary>
        /// Custom accessors keep the delegates in private fields, so the worker handlers and
        /// conclusion methods can check them for null and invoke them directly.
        /// </summary>
        public event AddedDevicesHandler AddedDevicesEvent
        {
            add    { handlerAddedDevicesEvent += value; }
            remove { handlerAddedDevicesEvent -= value; }
        }

        public event OperationResultHandler OperationResultEvent
        {
            add    { handlerOperationResultEvent += value; }
            remove { handlerOperationResultEvent -= value; }
        }
        
        public event ProgressBarHandler ProgressBarUpdateEvent
        {
            add    { handlerOperationProgressBarUpdateEvent += value; }
            remove { handlerOperationProgressBarUpdateEvent -= value; }
        }

        public event ConnectionStatusChangedHandler ConnectionStatusChanged
        {
            add { handlerConnectionStatusChangedEvent += value; }
            remove { handlerConnectionStatusChangedEvent -= value; }

        }
        #endregion

        #region Skin Related Methods
        /// <summary>
        /// Detaches from the previous device only when it reports a skin listener. Removing with a
        /// new delegate instance works because delegates compare by target and method. The new
        /// device must not be null, since it is subscribed at once, and the previous one must be an
        /// N2Device.
        /// </summary>
        public void SetSkinnedDevice(IN2Device device)
        {
            if (_skinnedDevice != null &&
                (_skinnedDevice as N2Device).HasSkinListener)
            {
                _skinnedDevice.SkinEvent -= new SkinEventHandler(_skinnedDevice_SkinEvent);
            }
            _skinnedDevice = device;
            _skinnedDevice.SkinEvent += new SkinEventHandler(_skinnedDevice_SkinEvent);
        }

        /// <summary>
        /// Translates skin actions into point-manager calls. Reads use the Skindeployer priority,
        /// and changes use the Write priority. Write and Override must arrive as
        /// SkinActionWithValueEventArgs or the cast throws. Any other action is ignored.
        /// </summary>
        private void _skinnedDevice_SkinEvent(object sender, SkinActionEventArgs saea)
        {
            switch (saea.SkinAction)
            {
                case SkinAction.Read:
                    _pointManager.ReadPoint4SkinPolling(saea.Points, (int)PollingPriority.Skindeployer);
                    break;
                
                case SkinAction.Write:
                    _pointManager.WritePoint(saea.Points, ((SkinActionWithValueEventArgs)saea).Value, (int)PollingPriority.Write);
                    break;
                
                case SkinAction.Override:
                    _pointManager.OverridePoint(saea.Points, ((SkinActionWithValueEventArgs)saea).Value, (int)PollingPriority.Write);
                    break;
                
                case SkinAction.Release:
                    _pointManager.ReleasePoint(saea.Points, (int)PollingPriority.Write);
                    break;            
            }
        }

        /// <summary>
        /// Interactive: asks for a .cn2o file and opens it once only to confirm it can be opened.
        /// It then reads the whole file into memory and asks for a destination folder.
        /// CompressionHelper unpacks the bytes there. If either dialog is cancelled nothing is
        /// written, though the file has already been read if the first one was accepted.
        /// </summary>
        public void UnpackSkin()
        {
            Stream myStream;
            OpenFileDialog openFileDialog1 = new OpenFileDialog();
            openFileDialog1.Filter = "cn2o files (*.cn2o)|*.cn2o";
            openFileDialog1.RestoreDirectory = true;
            FolderBrowserDialog folderBrowserDialog1 = new FolderBrowserDialog();

            Byte[] data;
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                if ((myStream = openFileDialog1.OpenFile()) != null)
                {
                    myStream.Close();
                    
                    FileStream sourceFile = new FileStream(openFileDialog1.FileName, FileMode.Open);
                    BinaryReader reader = new BinaryReader(sourceFile);

                    // The length is cast to int, so a file must fit within a single int-sized byte
                    // array.
                    data = reader.ReadBytes((int) sourceFile.Length);
                    if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
                    {
                        CompressionHelper.DecompressFiles(data,folderBrowserDialog1.SelectedPath);
                    }
                                        
                    reader.Close();
                    sourceFile.Close();
                }
            }
        }
        #endregion

        #region Services Methods
        /// <summary>
        /// Pure forwarder to the services manager; no polling or list changes.
        /// </summary>
        public bool ForceApplicationRunStatus(IFxDevice Device, eForceApplicationStatus Status)
        {
            return _sevicesManager.ForceApplicationRunStatus(Device, Status);
        }

        public bool SendTimeSynchronization(List<IN2Device> DevicesList)
        {
          return _sevicesManager.SendTimeSynchronization(DevicesList);
        }

        /// <summary>
        /// Applies the pass-through timeout with NULL_MODEM_REINIT_TIMEOUT as the retry count,
        /// without storing them as user settings. The sub-net is then opened on the first opened
        /// interface only. It returns false when none is open, and the temporary parameters stay in
        /// effect in that case.
        /// </summary>
        public bool OpenSubNet(IFxMasterDevice Device, bool IsPhysical)
        {
            //Set minimal sub-net supported timeout
            _SetTemporaryNetworkParameters(NetworkTimeout.PassThrough, NULL_MODEM_REINIT_TIMEOUT);

            foreach (IN2NetworkInterface eachNetIface in _server.NetworkInterfaces)
            {
                if (eachNetIface.IsOpened)
                    return _sevicesManager.OpenSubNet(eachNetIface, Device, IsPhysical);
            }
            return false;
        }

        /// <summary>
        /// Undoes a sub-net session. It drops queued requests for every address the master
        /// describes and stops polling. It then removes all pass-through devices and their watches,
        /// restarts polling, and restores the user's network parameters. Only then does it ask the
        /// services manager to close the sub-net.
        /// </summary>
        public bool CloseSubNet(IFxMasterDevice Device, bool ForceApplicationToRun)
        {
            // in order to remove devices and stop polling, associated points shall be removed from the queue
            if (Device.DeviceInfos != null)
            {
                for (int i = 0; i < Device.DeviceInfos.Count; i++)
                {
                    // Runs before any removal, so no request for a sub-net device is left queued
                    // against a device that is about to disappear.
                    _worker.RemoveRequestByAddressKey(Device.DeviceInfos[i].Address.ToString());
                }
            }

            // Stop polling
            _pollingManager.StopDevicesPolling();
            _pollingManager.StopWatchPolling();

            List<IN2Device> tmpDeviceList = new List<IN2Device>();

            // Remove all pass through devices from the devices list
            for (int i = 0; i < _devicesList.Count; i++)
            {
                if (_devicesList[i] is IPassThroughDevice)
                {
                    tmpDeviceList.Add(_devicesList[i]);
                }
            }

            for (int i = 0; i < tmpDeviceList.Count; i++)
            {
                RemoveWatchByDevice(tmpDeviceList[i]);
                RemoveDevice(tmpDeviceList[i]);
            }

            // Start Polling;
            _pollingManager.SetPolledDevicesList(ref _devicesList);
            _pollingManager.SetWatchList(ref _watchList);
                
            _pollingManager.StartDevicesPolling();
            _pollingManager.StartWatchPolling();

            // Restore initial network timeout parameters
            _RestoreNetworkParametersSetByUser();

            return _sevicesManager.CloseSubNet(Device, ForceApplicationToRun);
        }

        /// <summary>
        /// Finds the first listed device whose N2Address equals the device's master address. It
        /// returns false if none exists, or if the first match is not an IFxMasterDevice. The match
        /// is then cast to the concrete FxMasterDevice for the services manager.
        /// </summary>
        public bool SubNet_AttachDevice(IPassThroughDevice Device)
        {
            FxMasterDevice Master = null;
            for (int i = 0; i < _devicesList.Count; i++)
            {
                if (_devicesList[i].N2Address == Device.MasterDeviceN2Address)
                {
                    if (_devicesList[i] is IFxMasterDevice)
                    {
                        Master = (FxMasterDevice)_devicesList[i];
                        break;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            if (Master != null)
            {
                return _sevicesManager.AttachDevice(Master, Device);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Same master lookup and failure cases as SubNet_AttachDevice, ending in a detach instead.
        /// </summary>
        public bool SubNet_DetachDevice(IPassThroughDevice Device)
        {
            FxMasterDevice Master = null;
            for (int i = 0; i < _devicesList.Count; i++)
            {
                if (_devicesList[i].N2Address == Device.MasterDeviceN2Address)
                {
                    if (_devicesList[i] is IFxMasterDevice)
                    {
                        Master = (FxMasterDevice)_devicesList[i];
                        break;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            if (Master != null)
            {
                return _sevicesManager.DetachDevice(Master, Device);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Pure forwarder; cancellation of an upload is reported through the TrendUpload branch of
        /// _worker_ResultEvent.
        /// </summary>
        public bool TrendUpload(IFxDevice Device, String DestinationPath, bool ClearBufferEnabled)
        {
            return _sevicesManager.TrendUpload(Device, DestinationPath,ClearBufferEnabled);
        }
        #endregion

        #region IN2ClientPlugin Members

        /// <summary>
        /// Lets callers holding the client interface reach the plugin interface; it is the same
        /// object.
        /// </summary>
        public IN2ClientPlugin IN2ClientPlugin
        {
            get { return this; }
        }

        /// <summary>
        /// Receives only results of GenericCustomPlugInType requests, which _worker_ResultEvent
        /// keeps away from OperationResultEvent.
        /// </summary>
        public event WorkerResultHandler WorkerResultEvent
        {
            add { handlerWorkerResultEvent += value; }
            remove { handlerWorkerResultEvent -= value; }
        }

        public event WorkerProgressWorkHandler WorkerProgressWorkEvent
        {
            add { handlerWorkerProgressWorkEvent += value; }
            remove { handlerWorkerProgressWorkEvent -= value; }
        }

        public ReadOnlyCollection<IN2NetworkInterface> NetworkInterfaces
        {
            // A new read-only wrapper around a fresh list from the connection manager on each
            // access.
            get { return new ReadOnlyCollection<IN2NetworkInterface>(GetNetworkInterfaces()); }
        }

        public ReadOnlyCollection<IN2Device> Devices
        {
            // ReadOnlyCollection wraps the live device list without copying, so the view reflects
            // later adds and removes.
            get { return new ReadOnlyCollection<IN2Device>(_devicesList); }
        }

        /// <summary>
        /// The worker reports success as 0; any other code becomes false.
        /// </summary>
        public bool EnqueueWorkerRequest(WorkerRequest request)
        {
            if (_worker.Enqueue(request) != 0)
                return false;

            return true;
        }

        public bool AbortCurrentRequest()
        {
            return _worker.AbortCurrentRequest();
        }

        #endregion

        #region private
        /// <summary>
        /// Clears the list without stopping polling or detaching devices from the network
        /// interfaces.
        /// </summary>
        private void SessionManager_RemoveDevices(object sender, EventArgs e)
        {
            _devicesList.Clear();
        }

        /// <summary>
        /// Appends the session's devices with no duplicate check and no polling restart.
        /// </summary>
        private void SessionManager_LoadDevices(object sender, SessMgrLoadDevicesEventArgs e)
        {
            foreach (IN2Device d in e.Devices)
            {
                _devicesList.Add(d);
            }
        }

        /// <summary>
        /// Same filtering as RemoveWatchByDevice, but watch polling is neither stopped nor
        /// restarted; the caller owns that order.
        /// </summary>
        internal void _removeSessionWatches(IN2Device Device)
        {
            List<ICommProN2Point> tempWatches = new List<ICommProN2Point>();

            for (Int32 i = 0; i < _watchList.Count; i++)
            {
                if (_watchList[i].DeviceAddress != Device.N2Address)
                {
                    tempWatches.Add(_watchList[i]);
                }
            }
            _watchList = tempWatches;
            _pollingManager.SetWatchList(ref _watchList);
        }
        #endregion
        #region Events to Raise
        private AddedDevicesHandler       handlerAddedDevicesEvent;
        private OperationResultHandler    handlerOperationResultEvent;
        private ProgressBarHandler        handlerOperationProgressBarUpdateEvent;
        private ConnectionStatusChangedHandler handlerConnectionStatusChangedEvent;
        private WorkerResultHandler       handlerWorkerResultEvent;
        private WorkerProgressWorkHandler handlerWorkerProgressWorkEvent;
        #endregion
        #region Session Management Interface

        //The client will own the session manager which it will create and a public member will expose
        //the interface to the session manager.

        /// <summary>
        /// ISession Manager is owned by N2Client
        /// </summary>
        private SessionManager _sessionManager;
        public ISessionManager SessionManager
        {
            get { return _sessionManager; }
        }
        #endregion
        #region N2Device Management

        /// <summary>
        /// Internal access to the factory, whose value provider and network parameters are kept
        /// current by Open and _SetNetworkParameters.
        /// </summary>
        internal N2DeviceFactory DeviceFactory
        {
            get
            {
                return _deviceFactory;
            }
        }
        #endregion

        #region Point Management
        /// <summary>
        /// Internal variants accept any priority; the public methods above fix it.
        /// </summary>
        internal bool _ReadN2Point(List<ICommProN2Point> Points, int Priority)
        {
            return _pointManager.ReadPoint(Points, Priority);
        }

        internal bool _ReadN2TemplatePoint(List<ICommProN2Point> Points, int Priority)
        {
            return _pointManager.ReadTemplatePoint(Points, Priority);
        }

        internal bool _WriteN2Point(List<ICommProN2Point> Points, JALBERIO.Common.Types.IValue NewValue, int Priority)
        {
            return _pointManager.WritePoint(Points, NewValue, Priority);
        }

        internal bool _OverrideN2Point(List<ICommProN2Point> Points, JALBERIO.Common.Types.IValue NewValue, int Priority)
        {
            return _pointManager.OverridePoint(Points, NewValue, Priority);
        }

        internal bool _ReleaseN2Point(List<ICommProN2Point> Points, int Priority)
        {
            return _pointManager.ReleasePoint(Points, Priority);
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Runs after a successful Scan. For each opened interface, every network device not yet
        /// wrapped by a listed device gets a new wrapper. Already-known devices are found by
        /// comparing each listed N2Device's N2NetworkDevice reference. Polling restarts and
        /// AddedDevicesEvent fires once per opened interface, even when nothing was added.
        /// </summary>
        private void _ScanProcedureConclusion()
        {
            // Declared outside the interface loop, so each interface's event carries the devices
            // added for all earlier interfaces as well.
            List<IN2Device> addedDevices = new List<IN2Device>();
            bool _bAlreadyInList;
            foreach (IN2NetworkInterface eachIface in _server.NetworkInterfaces)
            {
                if (eachIface.IsOpened)
                {
                    foreach (IN2NetworkDevice foundN2Device in eachIface.Devices)
                    {
                        _bAlreadyInList = false;
                        foreach (IN2Device alreadyInListN2Device in _devicesList)
                        {
                            if (foundN2Device == ((N2Device)alreadyInListN2Device).N2NetworkDevice)
                            {
                                _bAlreadyInList = true;
                                break;
                            }
                        }

                        if (!_bAlreadyInList)
                        {
                            if (foundN2Device.IsFxDevice)
                            {
                                // The family ID is formatted as four uppercase hex digits with a
                                // 0x prefix, e.g. 26 becomes "0x001A". Fx devices whose family is
                                // unknown fall through to the third-party path below.
                                if ( Utils.FamilyIDExists ( "0x" + foundN2Device.FamilyID.ToString ("X4")))
                                {
                                    IFxDevice fxDevice = _deviceFactory.BuildFxDevice(foundN2Device, foundN2Device.SupportedOperation);
                                    _devicesList.Add(fxDevice);
                                    addedDevices.Add(fxDevice);
                                    // Skips the third-party build so the device is not added
                                    // twice.
                                    continue;
                                }
                            }

                            I3rdPartyDevice device = _deviceFactory.Build3rdPartyDevice(foundN2Device);
                            _devicesList.Add(device);
                            addedDevices.Add(device);
                        }
                    }

                    //stop polling
                    _pollingManager.StopDevicesPolling();

                    //restart polling with new devices
                    _pollingManager.SetPolledDevicesList(ref _devicesList);
                    _pollingManager.StartDevicesPolling();

                    if (handlerAddedDevicesEvent != null)
                    {
                        DevicesEventArgs deva = new DevicesEventArgs(addedDevices);
                        handlerAddedDevicesEvent(this, deva);
                    }
                }
            }
        }

        /// <summary>
        /// Runs after a successful ScanSubNet with a recorded master. Each new network device is
        /// matched by address to an entry of the master's DeviceInfos, and its device type and
        /// connection type choose the wrapper. Anything unmatched or not covered becomes a not-N2
        /// gateway device. AddedDevicesEvent is raised with its second argument set to true.
        /// </summary>
        private void _ScanSubNetProcedureConclusion()
        {
            List<IN2Device> addedDevices = new List<IN2Device>();
            bool _bAlreadyInList;
            foreach (IN2NetworkInterface eachIface in _server.NetworkInterfaces)
            {
                if (eachIface.IsOpened)
                {
                    foreach (IN2NetworkDevice foundN2Device in eachIface.Devices)
                    {
                        _bAlreadyInList = false;
                        foreach (IN2Device alreadyInListN2Device in _devicesList)
                        {
                            if (foundN2Device == ((N2Device)alreadyInListN2Device).N2NetworkDevice)
                            {
                                _bAlreadyInList = true;
                                break;
                            }
                        }

                        if (!_bAlreadyInList)
                        {
                            #region FX Device list treatment
                            IPassthruDeviceInfo deviceInfo = null;
                            for (int i = 0; i < _MasterDevice.DeviceInfos.Count; i++)
                            {
                                // The info's Address is compared as a string with the device's
                                // LogicalAddress; the first match wins.
                                if (_MasterDevice.DeviceInfos[i].Address.ToString() == foundN2Device.LogicalAddress)
                                {
                                    deviceInfo = _MasterDevice.DeviceInfos[i];
                                    break;
                                }
                            }
                            #endregion


                            bool found = false;

                            if (deviceInfo != null)
                            {
                                // An FX info type, or a device that reports itself as Fx, enters
                                // this branch. If the device is not Fx itself, or its family ID is
                                // unknown, nothing is built here and the fallback below applies.
                                if (deviceInfo.DeviceType == eDeviceType.FX || foundN2Device.IsFxDevice)
                                {
                                    if (foundN2Device.IsFxDevice)
                                    {
                                        if (Utils.FamilyIDExists("0x" + foundN2Device.FamilyID.ToString("X4")))
                                        {
                                            // Distributed links build a slave device. Gateway and
                                            // LPB both build a gateway device, differing only in
                                            // the final argument (true for Gateway, false for
                                            // LPB). Any other connection type builds nothing here
                                            // and falls back.
                                            if (deviceInfo.ConnectionType == ePassthruConnectionType.Distributed)
                                            {
                                                IFxSlaveDevice fxDevice = _deviceFactory.BuildFxSlaveDevice(foundN2Device, foundN2Device.SupportedOperation, _MasterDevice.N2Address, deviceInfo.IsAttached, true);
                                                _devicesList.Add(fxDevice);
                                                addedDevices.Add(fxDevice);
                                                found = true;
                                            }
                                            else
                                            {
                                                IFxGatewayDevice fxDevice = null;
                                                if (deviceInfo.ConnectionType == ePassthruConnectionType.Gateway)
                                                {
                                                    fxDevice = _deviceFactory.BuildFxGatewayDevice(foundN2Device, foundN2Device.SupportedOperation, _MasterDevice.N2Address, deviceInfo.IsAttached, true);
                                                }
                                                else if (deviceInfo.ConnectionType == ePassthruConnectionType.LPB)
                                                {
                                                    fxDevice = _deviceFactory.BuildFxGatewayDevice(foundN2Device, foundN2Device.SupportedOperation, _MasterDevice.N2Address, deviceInfo.IsAttached, false);
                                                }
                                                if (fxDevice != null)
                                                {
                                                    _devicesList.Add(fxDevice);
                                                    addedDevices.Add(fxDevice);
                                                    found = true;
                                                }

                                            }
                                        }
                                    }
                                }
                                else if (deviceInfo.DeviceType == eDeviceType.N2Open)
                                {
                                    // N2Open devices get a third-party gateway wrapper, with the
                                    // same Gateway/LPB split of the final argument; other
                                    // connection types fall back.
                                    I3rdPartyGatewayDevice device = null;
                                    if (deviceInfo.ConnectionType == ePassthruConnectionType.Gateway)
                                    {
                                        device = _deviceFactory.Build3rdPartyGatewayDevice(foundN2Device, _MasterDevice.N2Address, deviceInfo.IsAttached, true);
                                    }
                                    else if (deviceInfo.ConnectionType == ePassthruConnectionType.LPB)
                                    {
                                        device = _deviceFactory.Build3rdPartyGatewayDevice(foundN2Device, _MasterDevice.N2Address, deviceInfo.IsAttached, false);
                                    }
                                    if (device != null)
                                    {
                                        _devicesList.Add(device);
                                        addedDevices.Add(device);
                                        found = true;
                                    }
                                }
                                else if (deviceInfo.DeviceType == eDeviceType.System91 && deviceInfo.ConnectionType == ePassthruConnectionType.Gateway)
                                {
                                    ISystem91GatewayDevice device = _deviceFactory.BuildSystem91GatewayDevice(foundN2Device, _MasterDevice.N2Address, deviceInfo.IsAttached, false);
                                    _devicesList.Add(device);
                                    addedDevices.Add(device);
                                    found = true;
                                }
                            }

                            if (!found)
                            {
                                // Without a matching info entry the device is marked not attached.
                                bool isAttached = deviceInfo != null ? deviceInfo.IsAttached : false;
                                INotN2GatewayDevice device = _deviceFactory.BuildNotN2GatewayDevice(foundN2Device, _MasterDevice.N2Address, isAttached, false);
                                _devicesList.Add(device);
                                addedDevices.Add(device);
                            }
                        }
                    }

                    //stop polling
                    _pollingManager.StopDevicesPolling();

                    //restart polling with new devices
                    _pollingManager.SetPolledDevicesList(ref _devicesList);
                    _pollingManager.StartDevicesPolling();

                    if (handlerAddedDevicesEvent != null)
                    {
                        DevicesEventArgs deva = new DevicesEventArgs(addedDevices, true);
                        handlerAddedDevicesEvent(this, deva);
                    }
                }
            }
        }

        /// <summary>
        /// Finishes a download on the first opened interface only: the final break leaves the loop
        /// after it. The same break is used when that interface has no devices. The first device's
        /// physical medium decides what to do. RS485 needs nothing. A null modem is reconnected and
        /// its status re-read after a successful download. A dial-up link is reported Closed
        /// whatever the result.
        /// </summary>
        private void _DownloadProcedureConclusion (ProcedureResult Result)
        {
            foreach (IN2NetworkInterface eachIface in _server.NetworkInterfaces)
            {
                if (eachIface.IsOpened)
                {
                    if (eachIface.Devices == null || eachIface.Devices.Count ==0)
                        break;

                    switch (eachIface.Devices[0].PhysicalMedium)
                    {
                        case N2PhysicalMedium.N2oRS485:
                            break;

                        case N2PhysicalMedium.N2oNullModem:
                            if (Result == ProcedureResult.Success)
                            {
                                // Reconnects with this fixed connect string and pings once with
                                // WAIT_TIME before the status is read.
                                eachIface.Connect("initmodem=>HELO JALBERIO");
                                eachIface.Devices[0].Ping(WAIT_TIME);
                                try
                                {
                                    N2DeviceStatus status = eachIface.Devices[0].ReadStatus();
                                    // If the device is not yet WORKING, its status is re-read
                                    // about every 250 ms until it is or the 5-second protection
                                    // timer fires. A failed read waits an extra second. Each
                                    // status read is stored on the device.
                                    if (status.RunMode != N2DeviceStatus.eRunMode.WORKING)
                                    {
                                        StartProtectionTimer(5);
                                        do
                                        {
                                            try
                                            {
                                                status = eachIface.Devices[0].ReadStatus();
                                                eachIface.Devices[0].Status = status;
                                                if (status.RunMode == N2DeviceStatus.eRunMode.WORKING)
                                                {
                                                    // Only the success path disposes the timer; when it
                                                    // expires instead, the object is left until the next
                                                    // StartProtectionTimer replaces it.
                                                    KillProtectionTimer();
                                                    break;
                                                }
                                            }
                                            catch
                                            {
                                                System.Threading.Thread.Sleep(1000);
                                            }
                                            System.Threading.Thread.Sleep(WAIT_TIME);
                                        }
                                        while (_bProtectionTimerExpired == false);
                                    }
                                    else
                                        eachIface.Devices[0].Status = status;
                                }
                                catch (N2Exception)
                                {
                                    //eat the exception
                                }
                            }
                            break;

                        case N2PhysicalMedium.N2oDialUpModem:
                            if (handlerConnectionStatusChangedEvent != null)
                            {
                                ConnectionStatusChangedEventArgs csce = new ConnectionStatusChangedEventArgs(eachIface, eConnectionStatusChanged.Closed);
                                handlerConnectionStatusChangedEvent(this, csce);
                            }
                            break;

                        default:
                            break;
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// Only explored devices are handled, since only they have a profile with regions and
        /// points. Every point is passed to RemoveWatch, which skips points not watched but still
        /// stops and restarts watch polling for each one.
        /// </summary>
        private void _RemoveWatchedPoints(List<IN2Device> devices)
        {

            foreach (IN2Device device in devices)
            {
                if (device.IsExplored == true)
                {
                    foreach (ICommProN2Region region in device.N2Profile.Regions)
                    {
                        foreach (ICommProN2Point point in region.N2Points)
                        {
                            RemoveWatch(point);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// StoreValues decides whether these become the user's settings. The values then go to the
        /// connection manager, to the factory for devices built later, and to every existing
        /// device. Every listed device must be an N2Device for the as-cast call to succeed.
        /// </summary>
        private void _SetNetworkParameters(NetworkTimeout TimeoutMultiplier, int NumberOfRetries, bool StoreValues)
        {

            if (StoreValues == true)
            {
                _TimeoutMultiplierSetByUser = TimeoutMultiplier;
                _NumberOfRetriesSetByUser = NumberOfRetries;
            }
            _connectionManager.SetNetworkParameters((int) TimeoutMultiplier, NumberOfRetries);
            _deviceFactory.SetNetworkParameters((int) TimeoutMultiplier, NumberOfRetries);

            if (_devicesList.Count > 0)
            {
                foreach (IN2Device eachDevice in _devicesList)
                {
                    (eachDevice as N2Device).SetNetworkParameters((int) TimeoutMultiplier, NumberOfRetries);
                }
            }
        }

        /// <summary>
        /// Applies parameters without overwriting the stored user values, so they can be restored
        /// later.
        /// </summary>
        private void _SetTemporaryNetworkParameters(NetworkTimeout TimeoutMultiplier, int NumberOfRetries)
        {
            _SetNetworkParameters(TimeoutMultiplier, NumberOfRetries, false);
        }

        private void _RestoreNetworkParametersSetByUser()
        {
            SetNetworkParameters(_TimeoutMultiplierSetByUser, _NumberOfRetriesSetByUser);
        }


        /// <summary>
        /// One-shot timer: a period of 0 makes it fire once after secToWait seconds. The callback
        /// only sets _bProtectionTimerExpired, which the status loop in
        /// _DownloadProcedureConclusion checks.
        /// </summary>
        private void StartProtectionTimer(int secToWait)
        {
            _bProtectionTimerExpired = false;
            TimerCallback cb = new TimerCallback(TimerExpired);
            _ProtectionTimer = new System.Threading.Timer(cb, null, (secToWait * 1000), 0);
        }

        /// <summary>
        /// Disposes the timer and clears the flag; must only be called after StartProtectionTimer,
        /// since _ProtectionTimer is dereferenced.
        /// </summary>
        private void KillProtectionTimer()
        {
            _ProtectionTimer.Dispose();
            _ProtectionTimer = null;
            _bProtectionTimerExpired = false;
        }

        /// <summary>
        /// Runs on a thread-pool thread; its only effect is ending the status loop on its next
        /// check.
        /// </summary>
        private void TimerExpired(Object stateInfo)
        {
            _bProtectionTimerExpired = true;
        }

        #endregion
        #region Controlling Variables

        private bool _appCompatibilityEnabled;
        /// <summary>
        /// Written only when StoreValues is true, so temporary sub-net values never replace them.
        /// </summary>
        private NetworkTimeout _TimeoutMultiplierSetByUser;
        private int _NumberOfRetriesSetByUser;
        private System.Threading.Timer _ProtectionTimer;
        private Boolean _bProtectionTimerExpired;
        #endregion
    }
}
