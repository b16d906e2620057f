/*
 * Runs BACnet read requests through an IBacDocDriver and turns its asynchronous handles into
 * results. A request method starts an operation and returns a handle; completion is fetched with a
 * result callback either once (_getResult) or by polling every 10 ms (_waitResult) until the
 * driver reports done or failure, the timer elapses, the user aborts or the connection drops.
 * Request methods serialize on _csLockService, while AbortCurrentService and the timer only set
 * flags the polling loop reads. Multiple-read results come back as CRLF- and tab-separated text
 * that _fillReadPropertyMultipleData writes into the caller's IPropertyData list in order.
 */
using System;
using System.Collections.Generic;
using System.Timers;

using JALBERIOBacDocLib;
using JALBERIO.Utilities.Tracer;

using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

using System.Text.RegularExpressions;
using System.Runtime.InteropServices;
#pragma warning disable 0252
#pragma warning disable 0168
namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    partial class ObjectAccessService : BACnetService, IObjectAccessService
    {
        /// <summary>
        /// Result query used by _waitResult and _getResult: returns 0 when complete, a positive
        /// value while pending and a negative value on failure, with the value and error code as
        /// out parameters.
        /// </summary>
        private delegate int pGetResultCallBack(int handle, out Object pValue, out int errorCode);
        IBacDocDriver _driver;
        /// <summary>
        /// Checked with IsAlive before each driver call; _driver also holds the driver strongly, so
        /// it stays alive while this service keeps that reference.
        /// </summary>
        private System.WeakReference _weakRefDriver;

        /// <summary>
        /// Milliseconds; overwritten in the constructor from the general settings.
        /// </summary>
        private int _serviceTimeout = 3000; //msec
        Timer _timer;
        /// <summary>
        /// Set by the timer thread in _timerTick and read by the polling loop in _waitResult.
        /// </summary>
        bool _elapsed;
        IGeneralSettings _generalSettings;

        /// <summary>
        /// Set by AbortCurrentService and read by _waitResult, which then frees the request and
        /// reports ABORTED_BY_USER.
        /// </summary>
        bool _abortedRequested;

        Object _csLockService;

        public ObjectAccessService(IBacDocDriver driver, IGeneralSettings generalSettings)
            : base(ServiceTypeEnum.objectAccess.ToString())
        {
            _driver = driver;
            _generalSettings = generalSettings;
            _weakRefDriver = new System.WeakReference(_driver);

            // Timeout covers every retry plus one extra period: with ConfirmRequestTimeout 3 and
            // Nretry 2, tmp is 4 and (3*2+4)*1000 gives 10000 ms. The int cast comes before *1000,
            // so fractional seconds are truncated.
            double tmp = _generalSettings.ConfirmRequestTimeout + 1;
            _serviceTimeout = (int)(_generalSettings.ConfirmRequestTimeout * _generalSettings.Nretry + tmp) * 1000;

            // System.Timers.Timer repeats by default, but its handler only sets _elapsed, so extra
            // ticks are harmless; _waitResult starts and stops it.
            _timer = new Timer(_serviceTimeout);
            _timer.Elapsed += new ElapsedEventHandler(_timerTick);

            _csLockService = new Object();
        }

        // I need this property, for debugging purpose
        // with timeout service of 3 second, I'm not able to add a breakpoint inside this driver
        public int ServiceTimeout
        {
            get { return _serviceTimeout; }
            // Also moves the timer interval, so a new value applies to the next wait.
            set
            {
                _serviceTimeout = value;
                _timer.Interval = _serviceTimeout;
            }
        }

        //
        // IObjectAccessService methods
        //
        public int ReadProperty(int deviceId, ref IPropertyData pValue, int timeout)
        {
            lock (_csLockService)
            {

                int result = (int)BACnetMessagingError.BACNET_GENERAL_ERROR;

                try
                {
                    _timer.Interval = timeout * 1000;
                    result = ReadProperty(deviceId, ref pValue);
                }
                catch (Exception e)
                {
                    _timer.Interval = _serviceTimeout;
                }
                finally
                {
                    _timer.Interval = _serviceTimeout;
                }
                return result;
            }
        }

        /// <summary>
        /// Same per-call timeout handling as the device-id overload, for a request addressed
        /// directly.
        /// </summary>
        public int ReadProperty(IDirectAddressParameter directAddress, ref IPropertyData pValue, int timeout)
        {
            lock (_csLockService)
            {

                int result = (int)BACnetMessagingError.BACNET_GENERAL_ERROR;

                try
                {
                    _timer.Interval = timeout * 1000;
                    result = ReadProperty(directAddress, ref pValue);
                }
                catch (Exception e)
                {
                    _timer.Interval = _serviceTimeout;
                }
                finally
                {
                    _timer.Interval = _serviceTimeout;
                }
                return result;
            }
        }

        public int WritePropertyMultiple(int deviceId, List<IPropertyData> valueList)
        {
            lock (_csLockService)
            {
                // Throws while holding the lock; the lock is released as the exception leaves the
                // block.
                throw new NotImplementedException("WritePropertyMultiple");
            }
        }

        /// <summary>
        /// Takes no lock, so it can run on another thread while a request holds _csLockService; it
        /// only raises the flag that ends the polling loop.
        /// </summary>
        public void AbortCurrentService()
        {
            _abortedRequested = true;
            LogTracer.WriteMessage("Request service Abort....");
        }
        //
        // IObjectAccessService methods-end
        // 
        public int RequestReadProperty(int deviceId, ref IPropertyData pValue)
        {

            lock (_csLockService)
            {
                JALBERIO.Utilities.DesignByContract.Check.Ensure(IsConnected);

                int handle = -1;

                // The identifier packs type and instance together; both parts are sent as unsigned
                // values with property id and array index.
                uint objtype = (uint)BACnetUtility.GetObjTypeFromObjIdentifier(pValue.ObjectId);
                uint objInst = (uint)BACnetUtility.GetObjInstanceFromObjIdentifier(pValue.ObjectId);
                try
                {
                    _busyStatus(true);
                    handle =
                        _driver.RequestReadProperty((uint)deviceId,
                                                    objtype,
                                                    objInst,
                                                    (uint)pValue.PropertyId,
                                                    (uint)pValue.ArrayIndex);
                }
                finally
                {
                    _busyStatus(false);
                }
                return handle;
            }
        }

        /// <summary>
        /// Sends one request for the whole list as three parallel arrays built in list order. SEH
        /// and COM exceptions are swallowed, in which case the returned handle stays -1.
        /// </summary>
        public int RequestReadPropertyMultiple(int deviceId, ref IList<IPropertyData> valueDataList)
        {
            lock (_csLockService)
            {
                int handle = -1;
                JALBERIO.Utilities.DesignByContract.Check.Ensure(IsConnected);
                try
                {
                    _busyStatus(true);

                    Object lstobjId = ObjectAccessHelper.MakeObjectsIdArray(valueDataList);
                    Object lstPropId = ObjectAccessHelper.MakePropsIdArray(valueDataList);
                    Object lstArrayIds = ObjectAccessHelper.MakeArrayIdsArray(valueDataList);

                    handle = _driver.RequestReadPropertyMultiple((uint)deviceId,
                        ref lstobjId, ref lstPropId, ref lstArrayIds);

                }
                catch (SEHException hraisedException)
                {
                }
                catch (COMException comException)
                {
                }
                finally
                {
                    _busyStatus(false);
                }
                return handle;
            }
        }

        /// <summary>
        /// Polls a multiple-read handle once. On completion (0) the text result is parsed into
        /// valueDataList; if any entry carried an error, BACNET_REJECT_PROPRIETARY is returned
        /// instead. Access violations and null references become BACNET_GENERAL_ERROR.
        /// </summary>
        public int OnCompleteMultipleRequest(int handle, out int errorCode, ref IList<IPropertyData> valueDataList)
        {
            errorCode = (int)(int)BACnetMessagingError.BACNET_GENERAL_ERROR;
            int completed = 0;
            object pvalueA = null;

            try
            {
                if (_weakRefDriver.IsAlive)
                {
                    completed = _driver.GetMultipleResult(handle, ref pvalueA, ref errorCode);

                    if (completed == 0)
                    {
                        bool bResult = _fillReadPropertyMultipleData(pvalueA, valueDataList);
                        if (!bResult)
                        {
                            completed = (int)BACnetMessagingError.BACNET_REJECT_PROPRIETARY;
                        }
                    }
                }
            }
            catch (AccessViolationException e)
            {
                completed = (int)(int)BACnetMessagingError.BACNET_GENERAL_ERROR;
            }
            catch (NullReferenceException e)
            {
                completed = (int)(int)BACnetMessagingError.BACNET_GENERAL_ERROR;
            }
            return completed;
        }

        /// <summary>
        /// Releases the driver's record of a request; when not connected it only logs, leaving the
        /// handle unfreed.
        /// </summary>
        public void FreePendingRequest(int handle)
        {
            if (IsConnected)
            {
                _driver.FreePendingRequest(handle);
            }
            else
            {
                LogTracer.WriteMessage("FreePendingRequest Failed driver Closed");
            }
        }

        /// <summary>
        /// Blocks until the request finishes. An immediate 0 returns true at once; a positive
        /// result starts the timer and re-queries every 10 ms until the result is no longer
        /// positive, the timer fires, an abort is requested or the connection drops. Returns true
        /// only when the final result is 0.
        /// </summary>
        private bool _waitResult(int handle, out object pValue, ref int completed, ref int errorCode, pGetResultCallBack pCallback)
        {
            bool bResult = false;
            pValue = null;
            try
            {
                if (_weakRefDriver.IsAlive)
                {
                    completed = pCallback(handle, out pValue, out errorCode);
                }

                if (completed == 0)
                {
                    bResult = true;
                }
                else
                    if (completed > 0)
                    {
                        // The flag is cleared before the timer starts, so a tick left from an
                        // earlier wait does not end this loop at once.
                        _elapsed = false;
                        _timer.Start();
                        while (IsConnected &&
                            completed > 0 && !_elapsed && !_abortedRequested)
                        {
                            System.Threading.Thread.Sleep(10);
                            if (_weakRefDriver.IsAlive)
                            {
                                completed = pCallback(handle, out pValue, out errorCode);
                            }
                        }

                        // Failure or timeout without an abort frees the handle; a timeout also
                        // rewrites both codes to BACNET_STILL_DEVICE_OBJECT so the caller sees the
                        // timeout apart from a driver error.
                        if ((completed < 0 || _elapsed == true) && !_abortedRequested)
                        {
                            bResult = false;
                            FreePendingRequest(handle);
                            if (_elapsed)
                            {
                                completed = (int)BACnetMessagingError.BACNET_STILL_DEVICE_OBJECT;
                                errorCode = (int)BACnetMessagingError.BACNET_STILL_DEVICE_OBJECT;
                                LogTracer.WriteMessage("...service Aborted");
                            }
                        }
                        else if (_abortedRequested)
                        {
                            bResult = false;
                            FreePendingRequest(handle);
                            completed = (int)BACnetMessagingError.ABORTED_BY_USER;
                            errorCode = (int)BACnetMessagingError.ABORTED_BY_USER;

                        }
                        else
                        {
                            // Reached when the loop ended on success or on disconnection; a
                            // still-pending result after disconnection returns false without
                            // freeing the handle.
                            bResult = (completed == 0);
                        }

                    }
                // Stopped on every path that reaches here, but not when an exception jumps to a
                // catch block.
                _timer.Stop();
            }
            catch (AccessViolationException e)
            {
                completed = (int)(int)BACnetMessagingError.BACNET_GENERAL_ERROR;
                errorCode = (int)(int)BACnetMessagingError.BACNET_GENERAL_ERROR;
                bResult = false;
            }
            catch (NullReferenceException e)
            {
                completed = (int)(int)BACnetMessagingError.BACNET_GENERAL_ERROR;
                errorCode = (int)(int)BACnetMessagingError.BACNET_GENERAL_ERROR;
                bResult = false;
            }
            return bResult;
        }

        /// <summary>
        /// Non-blocking variant: one query only. A pending handle returns false without freeing so
        /// the caller can query again; a failure frees it.
        /// </summary>
        private bool _getResult(int handle, out object pValue, ref int completed, ref int errorCode, pGetResultCallBack pCallback)
        {
            bool bResult = false;
            pValue = null;
            if (_weakRefDriver.IsAlive)
            {
                completed = pCallback(handle, out pValue, out errorCode);
            }

            if (completed == 0)
            {
                bResult = true;
            }
            else
                if (completed < 0)
                {
                    bResult = false;
                    FreePendingRequest(handle);
                }
            return bResult;
        }

        private void _logError(int serviceResult, int errorCode, int deviceId, int objType, int objId, int propId)
        {
            if (IsConnected)
            {
                LogTracer.WriteError("serviceResult " + serviceResult + " readProperty FAILED error> " + errorCode +
                    " deviceId " + deviceId +
                    " ObjType " + objType +
                    " ObjInst " + objId +
                    " PropId " + propId);

                // Casts the error code to BacNetStandardError to log its name; codes without a
                // member print as the number.
                LogTracer.WriteError("BacNetStandardError " + ((BacNetStandardError)errorCode).ToString());
            }
            else
            {
                // Failures while disconnected are logged as messages, not errors, since the driver
                // is closing.
                LogTracer.WriteMessage("Closing driver.... ReadProperty abort -> deviceId " + deviceId +
                    " ObjType " + objType +
                    " ObjInst " + objId +
                    " PropId " + propId);
            }
        }

        /// <summary>
        /// Walks the response lines and fills valueDataList in order, one entry per completed
        /// value. Returns false if any entry held an error or the response was null.
        /// </summary>
        private bool _fillReadPropertyMultipleData(Object pValue, IList<IPropertyData> valueDataList)
        {

            bool isSuccessfulRun = true;
            string pdata;
            if (pValue != null)
            {
                pdata = (string)pValue;
                // split lines
                string[] datalines = Regex.Split(pdata, "\r\n");

                int iPropData = 0;
                // The last split element is skipped, so text ending in CRLF leaves no empty final
                // line; this also keeps datalines[indexData + 1] in range below.
                for (int indexData = 0; indexData < (datalines.Length - 1); indexData++)
                {
                    if (iPropData >= valueDataList.Count)
                        break;

                    // split objId, value pairs
                    string[] datapair = Regex.Split(datalines[indexData], "\t");

                    // Lines without a tab-separated second field are ignored without advancing to
                    // the next list entry.
                    if (datapair.Length > 1)
                    {
                        // put the propertyId data in the object managed by IProperty
                        string data = datapair[1];

                        // A value containing '%' is an error entry: the number after the first
                        // comma becomes the error code, e.g. "%x,31" gives 31, otherwise
                        // Jalberio_Unknow_Error. The raw text is stored as the value.
                        if (data.Contains("%"))
                        {
                            string[] strs = Regex.Split(data, ",");
                            int errorcode = (int)BacNetStandardError.Jalberio_Unknow_Error;
                            if (strs.Length > 1)
                            {
                                try
                                {
                                    errorcode = Convert.ToInt32(strs[1]);
                                }
                                catch
                                {
                                }

                            }
                            valueDataList[iPropData].Value = data;
                            valueDataList[iPropData].ErrorCode = errorcode;
                            iPropData++;
                            isSuccessfulRun = false;
                        }
                        else
                        {
                            int indexNextData = indexData + 1;
                            // A following line containing "..." marks a continuation: the
                            // converted part is appended but iPropData does not advance, so the
                            // next line's value is appended to the same entry.
                            if (datalines[indexNextData].Contains("..."))
                            {
                                data = ObjectAccessHelper.ConvertMultiResponseData(data,
                                        valueDataList[iPropData].ObjectId,
                                        valueDataList[iPropData].PropertyId);

                                string[] _ = Regex.Split(datalines[indexNextData], "\t");
                                // Uses += to build the value, so the caller's Value should start
                                // empty or null; any earlier text is kept in front.
                                valueDataList[iPropData].Value += data;
                                valueDataList[iPropData].ErrorCode = 0;
                            }
                            else
                            {
                                data = ObjectAccessHelper.ConvertMultiResponseData(data,
                                                valueDataList[iPropData].ObjectId,
                                                valueDataList[iPropData].PropertyId);

                                valueDataList[iPropData].Value += data;
                                valueDataList[iPropData].ErrorCode = 0;
                                iPropData++;
                            }
                        }

                    }
                }
            }
            else
            {
                foreach (IPropertyData item in valueDataList)
                    item.ErrorCode = -118;
                isSuccessfulRun = false;

            }
            if (!isSuccessfulRun)
            {
                pdata = (string)pValue;
            }
            return isSuccessfulRun;
        }

        /// <summary>
        /// Runs on a thread-pool thread; setting the flag is all it does, and the polling loop in
        /// _waitResult acts on it.
        /// </summary>
        private void _timerTick(object sender, ElapsedEventArgs e)
        {
            _elapsed = true;
        }
    }
}
#pragma warning restore 0168
#pragma warning restore 0252
