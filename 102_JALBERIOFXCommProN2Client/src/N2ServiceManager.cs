/*
 * Queues application, file and firmware transfers for devices on a worker, and checks whether an
 * application file fits a device. The constructor opens a compatibility database through a manager
 * obtained from CompatibilityMaker. CheckApplicationCompatibility builds device parameters from an
 * FxDevice's identifiers before asking that manager, and falls back to accepting any family in the
 * device's compatible group. The download methods walk the device list and enqueue one transfer
 * request per device, followed, in every overload but the firmware file-list one, by a device-ID
 * update request. On the first creation exception or rejected enqueue they clear the whole worker
 * queue, so no partial batch stays queued.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.CommPro.Compatibility;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    internal class N2ServiceManager
    {
        private IAppCompatibilityManager _appCompatibilityManager;
        
        // application server
        private IN2NetworkServer  _server;
        
        // fitered worker we request to
        private Worker _worker;
      

        #region Constructors
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="server">Worker server</param>
        /// <param name="worker">Filtered worker</param>
        /// <param name="compFilePath">Compatibility database path</param>
        public N2ServiceManager(IN2NetworkServer server, Worker worker, string compFilePath)
        {
            _server = server;
            _worker = worker;
            _createApplicationCompatibilityManager(compFilePath);
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Any failure to open the database surfaces as DirectoryNotFoundException carrying only
        /// the original message, so construction fails whenever the database cannot be opened.
        /// </summary>
        private void _createApplicationCompatibilityManager(string compFilePath)
        {
            CompatibilityMaker compatibilityMaker = null;
            compatibilityMaker = new CompatibilityMaker();
            _appCompatibilityManager = compatibilityMaker.GetAppCompatibilityManager();
            try
            {
                _appCompatibilityManager.OpenDatabase(compFilePath);
            }
            catch (Exception e)
            {
                throw new System.IO.DirectoryNotFoundException(e.Message);
            }
        }

        /// <summary>
        /// Returns null for anything that is not an FxDevice and for any parse failure, which is
        /// swallowed after a console message; callers treat null as a device error. FamilyID and
        /// CustomerID are parsed as hexadecimal text. FwRevision joins characters 2–3 and
        /// everything from index 4 on with a dot, so "xx0305" becomes "03.05".
        /// </summary>
        private IDeviceCompatibilityParams _createDeviceCompatibilityParams(IN2Device device)
        {
            IDeviceCompatibilityParams res = null;
            try
            {
                if (device is FxDevice)
                {
                    FxDevice fxDevice = (FxDevice)device;
                    res = _appCompatibilityManager.CreateDeviceParams();
                    res.FamilyID = Convert.ToUInt16(fxDevice.FamilyID, 16);
                    res.CustomerID = Convert.ToUInt16(fxDevice.CustomerID, 16);
                    res.FwRevision = fxDevice.FwVersion.Substring(2, 2) + "." + fxDevice.FwVersion.Substring(4);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine("N2ServiceManager: _createDeviceCompatibilityParams");
            }
            return res;
        }

        /// <summary>
        /// Returns the first procedure in the list that implements the download interface, or null
        /// when none does.
        /// </summary>
        private JALBERIO.FXCommProN2.Client.Procedures.IApplicationDownloadProcedure GetDownloadProcedure(List<Procedures.IProcedure> proceduresList)
        {
            foreach (Procedures.IProcedure proc in proceduresList)
            {
                if (proc is Procedures.IApplicationDownloadProcedure)
                {
                    return proc as Procedures.IApplicationDownloadProcedure;
                }
            }
            return null;
        }

        /// <summary>
        /// Takes the builder version from the first Application entry through
        /// Utils.GetBuilderVersion and compares that text with "4.0.0" using string.Compare. With
        /// no Application entry the empty string sorts first, and the check fails.
        /// </summary>
        private bool _CheckBuilderVersion(List<KeyValuePair<eJalberioFileTypeID, string>> ListOfFiles)
        {
            string sBuilderVersion = string.Empty;
            foreach (KeyValuePair<eJalberioFileTypeID, string> file in ListOfFiles)
            {
                if (file.Key == eJalberioFileTypeID.Application)
                {
                    sBuilderVersion = Utils.GetBuilderVersion(file.Value);
                    break;
                }
            }
            if (string.Compare(sBuilderVersion, "4.0.0") >= 0)
                return (true);
            
            return false;
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Starts from FirmwareNotCompatible. A null parameter set yields DeviceError without
        /// asking the database.
        /// </summary>
        public AppCompatibleState CheckApplicationCompatibility(IN2Device device, string appFilePath)
        {
            AppCompatibleState compState = AppCompatibleState.FirmwareNotCompatible;

            IDeviceCompatibilityParams deviceParams = _createDeviceCompatibilityParams(device);
            if (null == deviceParams)
            {
                compState = AppCompatibleState.DeviceError;
            }
            else
            {
                compState = _appCompatibilityManager.CheckApplicationCompatibility(appFilePath, deviceParams);

                // Check compatibility with the whole group family
                if (compState != AppCompatibleState.Compatible)
                {
                    // The cast holds because a non-null parameter set is only built for an
                    // FxDevice. When the direct check fails, the family ID read from the
                    // application file is compared with each hexadecimal ID in the device's
                    // compatible group, and the first match raises the result to Compatible. A
                    // null group leaves the database's answer in place.
                    string[] compatibleFamilyIds = Utils.GetCompatibleFamilyIds(((FxDevice)device).FamilyID); 
                    if (null != compatibleFamilyIds)
                    {
                        ushort familyId = 0;
                        XmlDocument doc = AppCompatibilityHelper.GetApplicationXmlDoc(appFilePath);
                        for (int i = 0; i < compatibleFamilyIds.Length; i++)
                        {
                            AppCompatibilityHelper.GetApplicationFamilyId(doc, ref familyId);
                            if (familyId == Convert.ToUInt16(compatibleFamilyIds[i], 16))
                            {
                                compState = AppCompatibleState.Compatible;
                                break;
                            }
                        }
                    }
                }
                // End Check compatibility with the whole group family
            }

            return compState;
        }

        /// <summary>
        /// For each device, queues the application download and then an ID update right after it. A
        /// creation failure clears the queue and rethrows. An enqueue that returns -1 clears the
        /// queue, stops the loop and returns false, so devices already handled lose their queued
        /// jobs too. An empty list returns true with nothing queued.
        /// </summary>
        public bool DownloadApplication(List<IN2Device> devices, string ApplicationFileName, bool enabledCheckFamilyId)
        {
            bool result = true;
            FxDevice dev = null;
            WorkerRequest req = null;
            foreach (IN2Device device in devices)
            {
                dev = device as FxDevice;
                    try
                    {
                        req = dev.CreateApplicationDownloadRequest(0, ApplicationFileName, enabledCheckFamilyId);
                    }
                    catch (ApplicationDownloadException e)
                    {
                        _worker.ClearQueue();
                        result = false;
                        throw e;
                    }
                if (_worker.Enqueue(req) == -1)
                {
                    result = false;
                    _worker.ClearQueue();
                    break;
                }
                // Device Ids Update
                req = dev.CreateUpdateDeviceIDsRequest(0);
                if (_worker.Enqueue(req) == -1)
                {
                    result = false;
                    _worker.ClearQueue();
                    break;
                }  
            }
            return result;
        }

        /// <summary>
        /// The builder-version check runs before any request is made, so a file that is too old
        /// throws without touching the queue. The rest works like the single-file overload, with
        /// the file list passed to each device.
        /// </summary>
        public bool DownloadApplication(List<IN2Device> devices, List<KeyValuePair<eJalberioFileTypeID, string>> ListOfFilesToDownload, bool enabledCheckFamilyId)
        {
            bool result = true;

            // check builder version
            if (!_CheckBuilderVersion(ListOfFilesToDownload))
            {
                throw new ApplicationDownloadException(AppDownloadCheckFailure.APD_Version_Too_Old);
            }
            FxDevice dev = null;
            WorkerRequest req = null;
            foreach (IN2Device device in devices)
            {
                dev = device as FxDevice;
                try
                {
                    req = dev.CreateFileDownloadRequest(0, ListOfFilesToDownload, enabledCheckFamilyId);
                }
                catch (ApplicationDownloadException e)
                {
                    _worker.ClearQueue();
                    throw e;
                }

                if (_worker.Enqueue(req) == -1)
                {
                    result = false;
                    _worker.ClearQueue();
                    break;
                }

                // Device Ids Update
                req = dev.CreateUpdateDeviceIDsRequest(0);
                if (_worker.Enqueue(req) == -1)
                {
                    result = false;
                    _worker.ClearQueue();
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Queues a single upload. A rejected enqueue clears the queue and returns false, and a
        /// creation exception clears it and is rethrown.
        /// </summary>
        public bool UploadApplication(IN2Device dev, eJalberioFileTypeID FileType, string UploadedFileName)
        {
            FxDevice device = dev as FxDevice;
            try
            {
                WorkerRequest req = device.CreateFileUploadRequest(0, FileType, UploadedFileName);
                if (_worker.Enqueue(req) == -1)
                {
                    _worker.ClearQueue();
                    return false;
                }
                return true;
            }
            catch (ApplicationDownloadException e)
            {
                _worker.ClearQueue();
                throw e;
            }
        }
        #endregion

        #region Firmware Methods
        /// <summary>
        /// Follows the same per-device pattern as DownloadApplication: a firmware request, then an
        /// ID update, with the queue cleared on a FirmwareDownloadException or a -1 from Enqueue.
        /// </summary>
        public bool DownloadFirmware(List<IN2Device> devices, string FirmwareFileName, bool BootProtected)
        {
            bool result = true;
           
            FxDevice dev = null;            
            WorkerRequest req = null;

            foreach (IN2Device device in devices)
            {
                dev = device as FxDevice;
            
                try
                {
                    req = dev.CreateFirmwareDownloadRequest(0, FirmwareFileName, BootProtected);
                }
                catch (FirmwareDownloadException e)
                {
                    _worker.ClearQueue();
                    result = false;
                    throw e;
                }

                if(_worker.Enqueue(req) == -1)
                {
                    result = false;
                    _worker.ClearQueue();
                    break;
                }
			
                // Device Ids Update
                req = dev.CreateUpdateDeviceIDsRequest(0);
                if (_worker.Enqueue(req) == -1)
                {
                    result = false;
                    _worker.ClearQueue();
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Unlike the other download methods, this overload queues only the firmware request for
        /// each device, with no ID update.
        /// </summary>
        public bool DownloadFirmware(List<IN2Device> devices, List<KeyValuePair<eJalberioFileTypeID, Firmware.sSelectedFile>> fileList)
        {
            bool result = true;

            FxDevice dev = null;
            WorkerRequest req = null;

            foreach (IN2Device device in devices)
            {
                dev = device as FxDevice;

                try
                {
                    req = dev.CreateFirmwareDownloadRequest(0, fileList);
                }
                catch (FirmwareDownloadException e)
                {
                    _worker.ClearQueue();
                    throw e;
                }
                
                if (_worker.Enqueue(req) == -1)
                {
                    result = false;
                    _worker.ClearQueue();
                    break;
                }
            }
            return result;
        }
        
        #endregion
    }
}
