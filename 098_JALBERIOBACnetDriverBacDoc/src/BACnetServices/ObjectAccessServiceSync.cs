/*
 * Sends BACnet read and write requests to the native driver and waits for their answers. Each
 * public waiting call takes _csLockService, so these calls run one at a time, and sets the busy
 * status around the driver call. The driver hands back a handle. _completeRead and _completeWrite
 * clear the abort flag, wait on that handle through _waitResult with _getSingleResult, and then
 * store the converted value or the error code on the property item. ReadPropertyMultiple waits
 * through _getMultipleResult instead, and OnCompleteRequest fetches a single result once without
 * waiting.
 */
using System;
using System.Collections.Generic;

using JALBERIOBacDocLib;
using JALBERIO.Utilities.Tracer;

using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    /// <summary>
    /// The waiting half of the object access service: each call sends its request to the native
    /// driver and polls it until it completes, fails, times out or is aborted.
    /// </summary>
    partial class ObjectAccessService
    {
        /// <summary>
        /// Reads one property of pValue's object from the device with this instance number. It
        /// returns the code _waitResult leaves, or the negative handle if the driver refused the
        /// request; pValue gets the value or an error code.
        /// </summary>
        public int ReadProperty(int deviceId, ref IPropertyData pValue)
        {
            lock (_csLockService)
            {
                // Checked inside the lock, before the busy status is set or the driver is called.
                JALBERIO.Utilities.DesignByContract.Check.Ensure(IsConnected);
                int objType = BACnetUtility.GetObjTypeFromObjIdentifier(pValue.ObjectId);
                int objInst = BACnetUtility.GetObjInstanceFromObjIdentifier(pValue.ObjectId);
                int handle;
                try
                {
                    _busyStatus(true);
                    handle = _driver.RequestReadProperty((uint)deviceId, (uint)objType, (uint)objInst,
                                                         (uint)pValue.PropertyId, (uint)pValue.ArrayIndex);
                    return _completeRead(handle, deviceId, objType, objInst, ref pValue);
                }
                finally
                {
                    // Cleared in finally, so the busy status is reset even when the request or the
                    // wait throws.
                    _busyStatus(false);
                }
            }
        }

        /// <summary>
        /// Same read, addressed by network, MAC, IP and ports instead of a device instance; the MAC
        /// is what the error log gets as the device id.
        /// </summary>
        public int ReadProperty(IDirectAddressParameter directAddress, ref IPropertyData pValue)
        {
            lock (_csLockService)
            {
                JALBERIO.Utilities.DesignByContract.Check.Ensure(IsConnected);
                int objType = BACnetUtility.GetObjTypeFromObjIdentifier(pValue.ObjectId);
                int objInst = BACnetUtility.GetObjInstanceFromObjIdentifier(pValue.ObjectId);
                // The IP address is held in a local because the driver takes it by ref, which a
                // property cannot be passed as.
                object ipAddress = directAddress.IPAddress;
                int handle;
                try
                {
                    _busyStatus(true);
                    handle = _driver.RequestReadPropertyByAddress((uint)directAddress.Network, (uint)directAddress.Mac, ref ipAddress,
                                                                  (uint)directAddress.UDPPort, (uint)directAddress.Port,
                                                                  (uint)objType, (uint)objInst,
                                                                  (uint)pValue.PropertyId, (uint)pValue.ArrayIndex);
                    return _completeRead(handle, directAddress.Mac, objType, objInst, ref pValue);
                }
                finally
                {
                    _busyStatus(false);
                }
            }
        }

        /// <summary>
        /// Every item's Value must start empty: the reply text is appended to it.
        /// </summary>
        public int ReadPropertyMultiple(int deviceId, ref List<IPropertyData> pValueList)
        {
            lock (_csLockService)
            {
                // An IList variable is needed because the request method takes that type by ref;
                // it names the same list unless that method replaces it.
                IList<IPropertyData> valueDataList = pValueList;
                int handle = RequestReadPropertyMultiple(deviceId, ref valueDataList);
                // A refused request returns its negative handle at once, and no item gets an error
                // code.
                if (handle < 0)
                {
                    return handle;
                }
                // Stays the general error (-1001) unless _waitResult sets it.
                int completed = (int)BACnetMessagingError.BACNET_GENERAL_ERROR;
                int errorCode = 0;
                object value;
                try
                {
                    _busyStatus(true);
                    // Reset before waiting, so the wait starts with no abort pending.
                    _abortedRequested = false;
                    if (_waitResult(handle, out value, ref completed, ref errorCode, _getMultipleResult))
                    {
                        // A reply that cannot be fitted to the items is reported as
                        // BACNET_REJECT_PROPRIETARY (51), even though the wait succeeded.
                        if (!_fillReadPropertyMultipleData(value, valueDataList))
                        {
                            completed = (int)BACnetMessagingError.BACNET_REJECT_PROPRIETARY;
                        }
                    }
                    else
                    {
                        // The request failed as a whole, so every item gets the same error code.
                        foreach (IPropertyData item in valueDataList)
                        {
                            item.ErrorCode = errorCode;
                        }
                    }
                }
                finally
                {
                    _busyStatus(false);
                }
                return completed;
            }
        }

        public int WriteProperty(int deviceId, IPropertyData pValue)
        {
            lock (_csLockService)
            {
                JALBERIO.Utilities.DesignByContract.Check.Ensure(IsConnected);
                int objType = BACnetUtility.GetObjTypeFromObjIdentifier(pValue.ObjectId);
                int objInst = BACnetUtility.GetObjInstanceFromObjIdentifier(pValue.ObjectId);
                // The conversion gives the data type tag and, for the properties it knows, the
                // value to send.
                BacDocPropertyData data = ObjectAccessHelper.ToBacDocObjectType(pValue);
                // A property the conversion does not list is written as the text the tool holds.
                object value = (data.Value != null) ? data.Value : pValue.Value;
                int handle;
                try
                {
                    _busyStatus(true);
                    handle = _driver.RequestWriteProperty((uint)deviceId, (uint)objType, (uint)objInst,
                                                          (uint)pValue.PropertyId, (uint)pValue.ArrayIndex,
                                                          (uint)pValue.Priority, data.DataType, ref value);
                    // The driver gets value by ref together with data.DataType, and _completeWrite
                    // then waits on the handle.
                    return _completeWrite(handle, deviceId, objType, objInst, pValue);
                }
                finally
                {
                    _busyStatus(false);
                }
            }
        }

        /// <summary>
        /// Write addressed directly, in the same form as the read by address.
        /// </summary>
        public int WriteProperty(IDirectAddressParameter directAddress, IPropertyData pValue)
        {
            lock (_csLockService)
            {
                JALBERIO.Utilities.DesignByContract.Check.Ensure(IsConnected);
                int objType = BACnetUtility.GetObjTypeFromObjIdentifier(pValue.ObjectId);
                int objInst = BACnetUtility.GetObjInstanceFromObjIdentifier(pValue.ObjectId);
                BacDocPropertyData data = ObjectAccessHelper.ToBacDocObjectType(pValue);
                // Same fallback as the write by device id: the unconverted value is sent when the
                // conversion gives none.
                object value = (data.Value != null) ? data.Value : pValue.Value;
                object ipAddress = directAddress.IPAddress;
                int handle;
                try
                {
                    _busyStatus(true);
                    handle = _driver.RequestWritePropertyByAddress((uint)directAddress.Network, (uint)directAddress.Mac, ref ipAddress,
                                                                   (uint)directAddress.UDPPort, (uint)directAddress.Port,
                                                                   (uint)objType, (uint)objInst,
                                                                   (uint)pValue.PropertyId, (uint)pValue.ArrayIndex,
                                                                   (uint)pValue.Priority, data.DataType, ref value);
                    return _completeWrite(handle, directAddress.Mac, objType, objInst, pValue);
                }
                finally
                {
                    _busyStatus(false);
                }
            }
        }

        /// <summary>
        /// Fetches a single-read result without waiting; zero means done and pValue is filled.
        /// </summary>
        public int OnCompleteRequest(int handle, ref IPropertyData pValue)
        {
            // Unlike the waiting calls, this takes no lock, sets no busy status and leaves the
            // abort flag as it is.
            int completed = (int)BACnetMessagingError.BACNET_GENERAL_ERROR;
            int errorCode = 0;
            object value;
            // One poll only. A false result with a code of zero or more leaves pValue untouched,
            // and only a negative code copies the error onto it.
            if (_getResult(handle, out value, ref completed, ref errorCode, _getSingleResult))
            {
                // No caller passes the object type here, so it is taken from pValue's object
                // identifier.
                pValue.Value = ObjectAccessHelper.ConvertSingleResponseData(value, BACnetUtility.GetObjTypeFromObjIdentifier(pValue.ObjectId), pValue);
                pValue.ErrorCode = 0;
            }
            else if (completed < 0)
            {
                pValue.ErrorCode = errorCode;
            }
            return completed;
        }

        private int _completeRead(int handle, int deviceId, int objType, int objInst, ref IPropertyData pValue)
        {
            // A refused request sets the general error (-1001) on the item and returns the
            // negative handle, so no wait is attempted.
            if (handle < 0)
            {
                pValue.ErrorCode = (int)BACnetMessagingError.BACNET_GENERAL_ERROR;
                return handle;
            }
            int completed = (int)BACnetMessagingError.BACNET_GENERAL_ERROR;
            int errorCode = 0;
            object value;
            _abortedRequested = false;
            if (_waitResult(handle, out value, ref completed, ref errorCode, _getSingleResult))
            {
                pValue.Value = ObjectAccessHelper.ConvertSingleResponseData(value, objType, pValue);
                pValue.ErrorCode = 0;
            }
            else
            {
                pValue.ErrorCode = errorCode;
                // Failures are logged with the device id or MAC and the object type, instance and
                // property.
                _logError(completed, errorCode, deviceId, objType, objInst, pValue.PropertyId);
            }
            return completed;
        }

        /// <summary>
        /// Like _completeRead, but a successful write only clears the error code, and any reply
        /// value is dropped.
        /// </summary>
        private int _completeWrite(int handle, int deviceId, int objType, int objInst, IPropertyData pValue)
        {
            if (handle < 0)
            {
                pValue.ErrorCode = (int)BACnetMessagingError.BACNET_GENERAL_ERROR;
                return handle;
            }
            int completed = (int)BACnetMessagingError.BACNET_GENERAL_ERROR;
            int errorCode = 0;
            object value;
            _abortedRequested = false;
            if (_waitResult(handle, out value, ref completed, ref errorCode, _getSingleResult))
            {
                pValue.ErrorCode = 0;
            }
            else
            {
                pValue.ErrorCode = errorCode;
                _logError(completed, errorCode, deviceId, objType, objInst, pValue.PropertyId);
            }
            return completed;
        }

        /// <summary>
        /// Gives _waitResult and _getResult one signature for the single and multiple fetches; the
        /// out parameters are set first because the driver takes them by ref.
        /// </summary>
        private int _getSingleResult(int handle, out object pValue, out int errorCode)
        {
            pValue = null;
            errorCode = 0;
            return _driver.GetSingleResult(handle, ref pValue, ref errorCode);
        }

        private int _getMultipleResult(int handle, out object pValue, out int errorCode)
        {
            pValue = null;
            errorCode = 0;
            return _driver.GetMultipleResult(handle, ref pValue, ref errorCode);
        }
    }
}
