using System;
using System.ComponentModel;
using System.Timers;
using JALBERIO.BACnet.Core;
using JALBERIO.CommPro;
using JALBERIO.CommPro.VMA;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Tracer;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Base class for download procedures
    /// </summary>
    internal abstract class DownloadProcedure : ProgressReportProcedure
    {
        #region CONST PART
        /// <summary>
        /// Field sizes in bytes for the file system header; FILE_SYS_HEADER_DIM (12) is the total
        /// header length.
        /// </summary>
        internal const int FILE_SYS_CHECKSUM_DIM = 2;
        internal const int FILE_SYS_ENTIRE_SIZE_DIM = 4;
        internal const int FILE_SYS_APP_ID_DIM = 4;
        internal const int FILE_SYS_VER_ID_DIM = 1;
        internal const int FILE_SYS_NUM_FILES_DIM = 1;
        internal const int FILE_SYS_HEADER_DIM = 12;

        internal const int FILE_DESC_FILE_ID_DIM = 1;
        internal const int FILE_DESC_SPARE_DIM = 1;
        internal const int FILE_DESC_FILE_SIZE_DIM = 4;
        internal const int FILE_DESC_FILE_OFFSET_DIM = 4;
        /// <summary>
        /// Each file descriptor takes 1 + 1 + 4 + 4 = 10 bytes.
        /// </summary>
        internal const int FILE_SYS_FILE_DESC_DIM = FILE_DESC_FILE_ID_DIM + FILE_DESC_SPARE_DIM + FILE_DESC_FILE_SIZE_DIM + FILE_DESC_FILE_OFFSET_DIM;

        internal const int FILE_INSTANCE_OPERATION = 0x00;
        internal const int FILE_INSTANCE_FW = 0x01;
        internal const int FILE_INSTANCE_APP = 0x02;
        internal const int FILE_INSTANCE_ZIP = 0x03;

        internal const int FILE_INSTANCE_P2P_TABLE = 0x01;
        internal const int FILE_INSTANCE_P2P_DIAGNOSTIC_TABLE = 0x02;

        protected const int kSleepTimeWaitForIdle = 500;
        protected const int kMaxWaitTimeoutInMinutes = 10;
        /// <summary>
        /// Default wait limit in ms: 300000 = 5 minutes.
        /// </summary>
        protected const int kTimeoutWait = 300000;


        protected int _waitTimeout = kTimeoutWait;

        // define an alias for a function that perform a controller operation with discrimination
        internal delegate bool genericControllerCallBack(IController controller);

        /// <summary>
        /// Jalberio TimeOut
        /// </summary>
        private const int KJalberioTimeOut = 5;
        /// <summary>
        /// Timeout for detect long procedure
        /// </summary>
        protected const int SPECIAL_TIMEOUT = 60;
        /// <summary>
        /// Num of Retry in special step
        /// </summary>
        protected const int SPECIAL_NUM_OF_RETRY = 10;
        #endregion

        private bool _elapsedTime;
        protected JALBERIO.FxCommProBACnet.Driver.BACnetServices.IObjectAccessService _objectAccessService = null;
        protected JALBERIO.FxCommProBACnet.Driver.BACnetServices.IFileAccessService _fileAccessService = null;
        protected JALBERIO.FxCommProBACnet.Driver.BACnetServices.IRemoteDeviceManagementService _remoteDeviceService = null;
        protected System.Timers.Timer _timer = null;

        public DownloadProcedure(JALBERIO.FxCommProBACnet.Driver.BACnetServices.IObjectAccessService objectAccessService,
             JALBERIO.FxCommProBACnet.Driver.BACnetServices.IFileAccessService fileAccessService,
             JALBERIO.FxCommProBACnet.Driver.BACnetServices.IRemoteDeviceManagementService remoteDeviceService)
        {
            _objectAccessService = objectAccessService;
            _fileAccessService = fileAccessService;
            _remoteDeviceService = remoteDeviceService;
            _timer = new System.Timers.Timer();
            // The timer is a one-shot limit for each wait; the wait methods start and stop it, and
            // some change its interval for a single wait.
            _timer.Interval = _waitTimeout;
            _timer.Elapsed += new ElapsedEventHandler(_timerTick);
        }

        public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            bool ret = base.Begin(worker, e);

            // Clears a timeout left over from an earlier run and restores the default limit, so
            // every run starts with a full wait.
            _elapsedTime = false;
            _waitTimeout = kTimeoutWait;
            return ret;
        }
        /// <summary>
        /// Send the command request for start download operation
        /// </summary>
        /// <param name="controller">the involved controller</param>
        /// <returns>
        /// the operation result code
        /// </returns>
        protected virtual int _sendStartDonwloadRequest(IController controller, int objId)
        {
            Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);
            int status = (int)ErrorType.Resp_StartDownLoadSeqError;

            int result = PrivateTransfertWrapper.StartFileDownload(controller.DeviceId,
                                                                                    objId);
                // A negative result keeps the error status, a positive one is also an error, and
                // only 0 gives Resp_OK.
                if (result >= 0)
                {
                    status = (result > 0 ? (int)ErrorType.Resp_StartDownLoadSeqError : (int)ErrorType.Resp_OK);
                }

            // log trace
            LogTracer.WriteMessage("_sendStartDonwloadRequest");
            return status;
        }
        /// <summary>
        /// Send the command request for end download operation
        /// </summary>
        /// <param name="controller">the involved controller</param>
        /// <returns>
        /// the operation result code
        /// </returns>
        protected virtual int _sendEndDonwloadRequest(IController controller, int objId)
        {
            int status = (int)ErrorType.Resp_StartDownLoadSeqError;

            int result = PrivateTransfertWrapper.EndFileDownload(controller.DeviceId,
                                                                                     objId);
                // Unlike start, any result that is not positive, including a negative one, is
                // reported as Resp_OK.
                status = (result > 0 ? (int)ErrorType.Resp_StartDownLoadSeqError : (int)ErrorType.Resp_OK);

            LogTracer.WriteMessage("_sendEndDonwloadRequest");
            return status;
        }
        /// <summary>
        /// waint the controller reinitialization: the system status property is read until the device answers
        /// </summary>
        /// <returns></returns>
        protected virtual int _waitReinitController(IController controller)
        {
            int result = (int)ErrorType.Resp_ExecTimeOut;
            bool looping = true;
            // use the defulat timeout
            _timer.Start();
            int devId = controller.DeviceId;
            int idSysStatus = controller.DeviceObject()[eBACnetPropertyIdentifier.SystemStatus].BACnetPropertyIdentifier;
            IPropertyData pd = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), idSysStatus);
            // Loop ends on the first successful read, when the timer sets _elapsedTime, or on
            // cancellation. A failed read sleeps kSleepTimeWaitForIdle (500 ms) before retrying.
            // The flag is never cleared here, so once a wait has timed out, later waits end at
            // once until Begin resets it.
            while (looping && (!_elapsedTime) && (!this._worker.CancellationPending))
            {
                result = _objectAccessService.ReadProperty(devId, ref pd);
                if (result == (int)ErrorType.Resp_OK)
                {
                    looping = false;
                }
                else
                {
                    //wait before to continue
                    System.Threading.Thread.Sleep(kSleepTimeWaitForIdle);
                }
            }
            // A read that succeeds on the same pass as the timer fires is still reported as a
            // timeout, because the elapsed flag wins over the read result.
            if (_elapsedTime)
            {
                result = (int)ErrorType.Resp_ExecTimeOut;
            }
            _timer.Stop();
            return result;
        }
        protected virtual int _waitReinitController(IController controller, int timeout)
        {
            int result;
            // The timeout argument is in minutes: SPECIAL_TIMEOUT (60) seconds per unit times 1000
            // ms, so a timeout of 10 gives 600000 ms. The default interval is put back afterwards
            // so later waits keep the normal limit.
            _timer.Interval = timeout * SPECIAL_TIMEOUT * 1000;
            result = _waitReinitController(controller);
            _timer.Interval = _waitTimeout;
            return result;
        }
        /// <summary>
        /// Wait the execution of a specific task
        /// </summary>
        /// <param name="loopTime"> time to wait at each loop time</param>
        /// <param name="timeout"> max time for waiting procedure</param>
        /// <param name="controller">the involved controller</param>
        /// <param name="pCall">is  a pointer to a specific function that check for termination: if it returns true the waiting is over </param>
        /// <returns></returns>
        protected virtual int _genericWait(int loopTime, int timeout, IController controller, genericControllerCallBack pCall)
        {
            // The timeout is in minutes, e.g. 2 gives 2 * 60 * 1000 = 120000 ms. The interval is
            // reset to _waitTimeout at the end, so the longer limit applies only to this wait.
            _timer.Interval = timeout * SPECIAL_TIMEOUT * 1000;
            int result = (int)ErrorType.Resp_ExecTimeOut;
            bool looping = true;
            _timer.Start();
            while (looping && (!_elapsedTime) && (!this._worker.CancellationPending))
            {
                // The callback is polled every loopTime ms; returning true is the only path to
                // Resp_OK.
                if (pCall(controller))
                {
                    looping = false;
                    result = (int)ErrorType.Resp_OK;
                }
                else
                {
                    System.Threading.Thread.Sleep(loopTime);
                }
            }
            if (_elapsedTime)
            {
                result = (int)ErrorType.Resp_ExecTimeOut;
            }

            _timer.Stop();
            // reset default timeout
            _timer.Interval = _waitTimeout;
            return result;
        }
        /// <summary>
        /// Wait the controller to achieve the idle status: the status property is read until the device reports it is ready
        /// </summary>
        /// <returns>
        /// the operation result code
        /// </returns>
        protected virtual int _waitForIdleStatus(IController controller)
        {
            Check.Ensure(controller.NetworkStatus == NetworkStatus.Online);

            _timer.Start();
            int status = (int)ErrorType.Resp_OK;
            bool looping = true;
            int ret = 0;
            IPropertyData pd = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), 9007);
            while (looping && (!_elapsedTime) && (!this._worker.CancellationPending))
            {
                try
                {
                    // The read uses the short KJalberioTimeOut so that a silent device does not
                    // hold the loop much past the overall timer.
                    ret = _objectAccessService.ReadProperty(controller.DeviceId, ref pd, KJalberioTimeOut);
                    // wait a little bit due to avoid TRANSACTION_INVALID from device
                    System.Threading.Thread.Sleep(kSleepTimeWaitForIdle);

                    // Leaves the loop only when the read succeeds and the device reports ready. A
                    // successful read with another status keeps polling.
                    if ((ret == (int)ErrorType.Resp_OK) && (CommProConverter.ToBACnetFxStatus(pd.Value) == eBACnetFxStatus.Idle))
                    {
                        status = (int)ErrorType.Resp_OK;
                        looping = false;
                    }
                    else
                        // (errorcode == BAC_STATUS_REJECT) or DEVICE_SERVICES_TIMEOUT then WAIT AND RETRY
                        if ((ret != (int)ErrorType.Resp_OK) && (pd.ErrorCode != (int)BacNetStandardError.RejectReceived) &&
                            (pd.ErrorCode != (int)BacNetStandardError.Service_Polling_TimeOut))
                        {
                            status = pd.ErrorCode;
                            looping = false;
                        }
                }
                catch (Exception error)
                {
                    // An exception does not end the loop; the status is cleared when a later read
                    // finds the device idle, so it is returned only if a timeout or cancellation
                    // follows.
                    LogTracer.WriteException("DownloadApplicationProcedure::_waitForIdleStatus", error);
                    status = (int)ErrorType.Resp_ObjectAccessError;
                }
            }
            if (_elapsedTime)
            {
                status = (int)ErrorType.Resp_ExecTimeOut;
            }
            _timer.Stop();
            return status;
        }
        protected virtual int _completeDownload(IController controller)
        {
            int status = (int)ErrorType.Resp_OK;
            // wait a bit
            System.Threading.Thread.Sleep(1000);
            // wait and check if it ends the reinitialization phase
            status = _waitReinitController(controller,10);
            if (status == (int)ErrorType.Resp_OK )
            {
                // read the system status property to obtain the new updates values
                int idPropSystem = (int)eBACnetPropertyIdentifier.SystemStatus;
                IPropertyData pdSyste = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), idPropSystem);
                status = _objectAccessService.ReadProperty(controller.DeviceId, ref pdSyste);
                // The stored system status is updated only when the read succeeded and the value
                // is valid; otherwise the old value is kept and the read status is returned.
                if (status == (int)ErrorType.Resp_OK && pdSyste.IsValid())
                {
                    Check.Invariant(pdSyste.IsValid());
                    controller.DeviceObject().SetData(idPropSystem, pdSyste.Value);
                }
            }
            return status;
        }
        /// <summary>
        /// Check the Customer ID conformance
        /// </summary>
        /// <param name="AppFileStream"></param>
        /// <returns></returns>
        protected bool _CheckCustomerID(IFxController controller,byte[] AppFileStream)
        {
            // A device customer ID of 0 accepts any file. Otherwise the file ID must match the
            // firmware revision property value, compared as uppercase hex without padding, e.g.
            // 0x1A -> "1A".
            bool ret = true;
            // read from the device
            ushort deviceCustomerID = controller.CustomerID();
            // The device side of the comparison is the DeviceFwRevision value, not
            // deviceCustomerID; deviceCustomerID only turns the check on or off.
            int customeridProperty = Convert.ToInt32(controller.DeviceObject()[eBACnetPropertyIdentifier.FirmwareRevision].Value);
            string deviceCustomerHex = customeridProperty.ToString("X");
            // read from the file
            ushort appFileCustomerId = CommProUtility.GetApplicationCustomerID(ref AppFileStream);
            string appFileCustomerHex = appFileCustomerId.ToString("X");

            // check the conformance
            if (deviceCustomerID != 0 && (appFileCustomerHex.CompareTo(deviceCustomerHex) != 0))
            {
                ret = false;
            }
            return ret;
        }
        /// <summary>
        /// Check the Family ID conformance
        /// </summary>
        /// <param name="AppFileStream"></param>
        /// <returns></returns>
        protected bool _CheckFamilyID(IFxController controller,byte[] AppFileStream)
        {
            bool ret = true;
            // read from the file
            ushort appFileFamilyID = CommProUtility.GetApplicationFamilyID(ref AppFileStream);
            // read from the device
            int deviceFamilyID = controller.FamilyID;

            string deviceFamilyHex = deviceFamilyID.ToString("X");
            string appFileFamilyHex = appFileFamilyID.ToString("X");

            // check the conformance
            if (deviceFamilyHex.CompareTo(appFileFamilyHex) != 0)
            {
                ret = false;
            }
            return ret;
        }

        protected void _setOffLineNetworkStatus(IController icontroller)
        {
            // Only the concrete Controller class can change network status, so a different
            // IController implementation breaks this precondition.
            Check.Ensure(icontroller is Controller);
            Controller controller = icontroller as Controller;
            controller.SetNetworkStatus(NetworkStatus.Offline);
        }

        private void _timerTick(object sender, ElapsedEventArgs e)
        {
            // Runs on a thread-pool thread; the wait loops read this flag to stop. Begin clears it
            // for each new run.
            this._elapsedTime = true;
        }
        /// <summary>
        /// set device invalid due to no hw related product
        /// </summary>
        /// <param name="c"></param>
        protected void _removeControllerProfile(IController c)
        {
            // The profile and system status can be changed only on the concrete Controller type.
            Check.Require(c is Controller);
            Controller ctrl = c as Controller;
            ctrl.UnloadProfile();
            // Marking the device unexplored and setting NON_JALBERIO makes it appear as an
            // unsupported device until it is explored again.
            ctrl.DeviceObject().IsExplored = false;
            ctrl.DeviceObject()[eBACnetPropertyIdentifier.SystemStatus].Value = CommProConverter.ToBACnetSystemStatus(eBACnetSystemStatus.NON_JALBERIO);
        }
        protected bool _isInvalidRecord(Byte b)
        {
            bool ret = false;
            // A byte of 0xFF marks an invalid record.
            if (b == 0xFF)
            {
                ret = true;
            }
            return ret;
        }
    }
}
