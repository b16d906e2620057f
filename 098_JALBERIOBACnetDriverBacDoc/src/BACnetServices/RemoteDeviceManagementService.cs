/*
 * Wraps a BACnet driver object to run remote device management: Who-Is and Who-Has broadcasts,
 * reading back identified devices and I-Have replies, device reinitialization, time
 * synchronization and private transfers. Every public method locks the instance, so only one
 * driver call from this service runs at a time. The driver returns its results as CRLF-separated
 * text or as arrays, and the private parsers turn these into info objects. Recording of I-Have
 * replies is switched on by the first WhoHas call. ReinitializeDevice gets a request handle, and
 * _waitResult polls it with a timer as the timeout.
 */
using System;
using System.Collections.Generic;
using System.Timers;
using System.Text.RegularExpressions;

using JALBERIOBacDocLib;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;


namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    internal class RemoteDeviceManagementService : BACnetService, IRemoteDeviceManagementService
    {
        #region private fields

        /// <summary>
        /// Strong reference used for every driver call; the weak reference below only gates the
        /// polling calls in _waitResult.
        /// </summary>
        private IBacDocDriver _driver;
        private WeakReference _weakRefDriver;
        /// <summary>
        /// Written by the timer's Elapsed handler on a pool thread and read by the polling loop in
        /// _waitResult; reset before each wait.
        /// </summary>
        private bool _elapsed;
        private string _serviceType = ServiceTypeEnum.RemoteDeviceManagement.ToString();
        /// <summary>
        /// Milliseconds; becomes both the timer interval and the upper bound on how long
        /// _waitResult polls.
        /// </summary>
        private int _serviceTimeout = 1000;
        private Timer _timer;
        /// <summary>
        /// Once set it is never cleared, so EnableIHAVERecording is sent to the driver at most once
        /// per service instance.
        /// </summary>
        private bool _enableIHAVErecording;

        #endregion

        #region constructors

        public RemoteDeviceManagementService(IBacDocDriver driver)
            : base(ServiceTypeEnum.RemoteDeviceManagement.ToString())
        {
            _driver = driver;
            _weakRefDriver = new WeakReference(_driver);

            // The timer is only created here; _waitResult starts it and stops it again.
            _timer = new Timer(_serviceTimeout);
            _timer.Elapsed += new ElapsedEventHandler(_timer_Elapsed);
        }

        #endregion

        #region IBACnetService  members

        /// <summary> Service timeout 
        /// 
        /// </summary>
        public int ServiceTimeout
        {
            get
            {
                return _serviceTimeout;
            }
            set
            {
                // Updating the running timer's interval keeps the wait timeout in step with this
                // property.
                _serviceTimeout = value;
                _timer.Interval = _serviceTimeout;
            }
        }

        public void WhoIs(int sAddress, int eAddress)
        {
            lock (this)
            {
                _driver.WhoIs((uint)sAddress, (uint)eAddress);
            }
        }

        public void WhoHas(int sAddress, int eAddress, int objId)
        {
            lock (this)
            {
                // Recording must be on before the Who-Has goes out, or the I-Have replies it
                // triggers would not be available to GetReceivedIHAVE.
                if (!_enableIHAVErecording)
                {
                    _enableIHAVErecording = true;
                    _driver.EnableIHAVERecording();
                }
                object unknwonValue = null;
                _driver.WhoHas((uint)sAddress, (uint)eAddress, objId, ref unknwonValue);
            }
        }

        public void WhoHas(int sAddress, int eAddress, string objName)
        {
            lock (this)
            {
                if (!_enableIHAVErecording)
                {
                    _enableIHAVErecording = true;
                    _driver.EnableIHAVERecording();
                }
                // -1 with the name passed as the object asks the driver to search by name instead
                // of by object identifier.
                int objId = -1;
                object unknownObject = objName;
                _driver.WhoHas((uint)sAddress, (uint)eAddress, objId, ref unknownObject);
            }
        }

        /// <summary>GetReceivedIHAVE
        /// 
        /// </summary>
        /// <returns></returns>
        public List<IBACnetIHAVEInfo> GetReceivedIHAVE()
        {
            lock (this)
            {
                List<IBACnetIHAVEInfo> list = new List<IBACnetIHAVEInfo>();
                object info = null;
                try
                {
                    // Starts at 1 so the loop body runs at least once; the loop ends when the
                    // driver reports a count of 0.
                    int count = 1;
                    while (count != 0)
                    {
                        count = _driver.GetReceivedIHAVE(ref info);
                        if (info != null && info.GetType() == typeof(string))
                        {
                            string str = (string)info;
                            // Each string from the driver can hold several replies, one per CRLF
                            // line; lines that fail to parse, such as an empty trailing line, are
                            // skipped.
                            string[] infos = Regex.Split(str, "\r\n");
                            foreach (string infoIHAVE in infos)
                            {
                                BACnetIHAVEInfo ihaveInfo = null;
                                if (this._parserIHAVEInfo(infoIHAVE, out ihaveInfo))
                                {
                                    list.Add((IBACnetIHAVEInfo)ihaveInfo);
                                }
                            }
                        }
                        // Cleared so that a later call which leaves info unset does not parse the
                        // previous string again.
                        info = null;
                    }
                }
                catch (AccessViolationException ex)
                {
                    Utilities.Tracer.LogTracer.WriteException("GetReceivedIHAVE", ex);
                }
                catch (System.Runtime.InteropServices.COMException ex)
                {
                    Utilities.Tracer.LogTracer.WriteException("", ex);
                }
                // After a caught exception, the replies collected before the failure are still
                // returned.
                return list;
            }
        }

        public List<IBACnetDeviceInfo> GetIdentifiedDevicesInfo()
        {
            lock (this)
            {
                BACnetDeviceInfo deviceInfo = null;

                List<IBACnetDeviceInfo> listDevInfo = new List<IBACnetDeviceInfo>();
                try
                {
                    object info = null;

                    _driver.GetDevicesInfo(ref info);

                    if (info.GetType() == typeof(string))
                    {
                        string str = (string)info;
                        // Each line is one device record in the comma format read by
                        // _parserDeviceInfo.
                        string[] infos = Regex.Split(str, "\r\n");
                        foreach (string infoAddress in infos)
                        {
                            if (this._parserDeviceInfo(infoAddress, out deviceInfo))
                            {
                                listDevInfo.Add((IBACnetDeviceInfo)deviceInfo);
                            }
                        }
                    }
                }
                catch (AccessViolationException ex)
                {
                    Utilities.Tracer.LogTracer.WriteException("GetIdentifiedDevicesInfo", ex);
                }
                return listDevInfo;
            }
        }

        public List<int> GetIdentifiedDevices()
        {
            lock (this)
            {
                List<int> listDevices = new List<int>();
                try
                {
                    object unknownPtr = null;
                    _driver.getDevices(ref unknownPtr);

                    // The driver fills the object with an array of integers; zero entries are left
                    // out of the result.
                    var dArr = (Array)unknownPtr;
                    for (int i = 0; i < dArr.Length; i++)
                    {
                        if ((int)dArr.GetValue(i) != 0)
                            listDevices.Add((int)dArr.GetValue(i));
                    }
                    unknownPtr = null;
                    dArr = null;
                }
                catch (AccessViolationException ex)
                {
                    Utilities.Tracer.LogTracer.WriteException("GetIdentifiedDevices", ex);
                }

                return listDevices;
            }
        }

        public int ReinitializeDevice(int deviceid, ReinitializeType start, string pwd)
        {
            lock (this)
            {
                // Stays 0 if the driver call throws.
                int completed = 0;
                try
                {
                    object pwdObj = pwd;
                    int handle = _driver.ReinitializeDevice((uint)deviceid, (ushort)start, ref pwdObj);
                    // A negative handle means the request was not sent, and that negative code is
                    // returned as is. Otherwise the outcome of the pending request decides the
                    // result.
                    if (handle >= 0)
                    {
                        this._waitResult(handle, ref completed);
                    }
                    else
                    {
                        completed = handle;
                    }
                }
                catch (AccessViolationException ex)
                {
                    Utilities.Tracer.LogTracer.WriteException("ReinitializeDevice", ex);
                }
                return completed;
            }
        }

        public void TimeSynchronization(bool useUTC)
        {
            lock (this)
            {
                _driver.TimeSynch(useUTC);
            }
        }

        public int PrivateTransfer(int deviceId, int serviceNumber, byte[] payload)
        {
            lock (this)
            {
                int err = 0;
                object objSeq = payload;
                try
                {
                    // An unconfirmed transfer has no handle to wait on, so the driver's return
                    // code is passed straight back.
                    err = _driver.UnConfirmPrivateTransfer((uint)deviceId, (uint)serviceNumber, ref objSeq);
                }
                catch (AccessViolationException ex)
                {
                    Utilities.Tracer.LogTracer.WriteException("PrivateTransfer", ex);
                }
                return err;
            }
        }

        public int GetReceivedPrivateTransfer(out IBACnetPrivateTransfertInfo info)
        {
		    lock (this)
		    {
			    
                int err = 0;
                int vendorId = 0, serviceNumber = 0, sequenceIndex = 0;
                object receceivedObj = null;
                try
                {

                    err = _driver.GetReceivedConfirmPrivateTransfer(ref vendorId, ref serviceNumber, ref sequenceIndex, ref receceivedObj);
                }
                catch (AccessViolationException ex)
                {
                    Utilities.Tracer.LogTracer.WriteException("GetReceivedPrivateTransfer", ex);
                }

                // If the driver left the object null, both casts give null and the info carries a
                // null payload; info is always assigned, even after a caught exception.
                var dArr = (Array)receceivedObj;
                byte[] received = (byte[])dArr;
                info = new BACnetPrivateTransfertInfo(vendorId, serviceNumber, sequenceIndex, received);

                return err;

		    }
        }

        #endregion

        #region private methods

        private bool _parserDeviceInfo(string info, out BACnetDeviceInfo deviceInfo)
        {
            bool isParsed = false;
            deviceInfo = null;
            try
            {
                // Expects at least four comma-separated fields: the first three are decimal and
                // the fourth is hexadecimal, for example "1,2,3,2000A" gives 1, 2, 3 and an object
                // id of 0x2000A = 131082. Extra fields are ignored.
                string[] infos = info.Split(new char[] { ',' });
                if (infos.Length >= 4)
                {
                    int objId = int.Parse(infos[3], System.Globalization.NumberStyles.AllowHexSpecifier);
                    deviceInfo = new BACnetDeviceInfo(
                        Convert.ToInt32(infos[0]),
                        Convert.ToInt32(infos[1]),
                        Convert.ToInt32(infos[2]),
                        objId);

                    isParsed = true;
                }
            }
            catch (Exception)
            {
                isParsed = false;
                deviceInfo = null;
            }
            return isParsed;
        }

        private bool _parserIHAVEInfo(string info, out BACnetIHAVEInfo ihaveInfo)
        {
            bool isParsed = false;
            ihaveInfo = null;
            try
            {
                // Expects space-separated tokens: a decimal number, a hexadecimal object id and a
                // third token taken as text. For example "5 C00001 Name" gives 5, 12582913 and
                // "Name". Anything after the third token is dropped.
                string[] infos = info.Split(new char[] { ' ' });
                if (infos.Length >= 3)
                {
                    int objId = int.Parse(infos[1], System.Globalization.NumberStyles.AllowHexSpecifier);

                    ihaveInfo = new BACnetIHAVEInfo(
                        Convert.ToInt32(infos[0]),
                        objId,
                        infos[2]);
                    isParsed = true;
                }
            }
            catch (Exception ex)
            {
                isParsed = false;
                ihaveInfo = null;
                Utilities.Tracer.LogTracer.WriteException("_parserDeviceInfo", ex);
            }
            return isParsed;
        }

        #endregion

        #region event handlers

        private void _timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            // Only raises a flag; the polling loop in _waitResult notices it after its next sleep.
            _elapsed = true;
        }

        #endregion


        /// <summary>
        /// Polls the driver for the result of a pending request. The returned value is true only
        /// when the polling loop ended with a non-negative code. The caller reads the final code
        /// from completed: 0 or below from the first poll is returned as is, a positive value means
        /// the request is still pending, and a timeout becomes ErrorReceived (-118).
        /// </summary>
        private bool _waitResult(int handle, ref int completed)
        {
            bool result = false;
            int size = 0;
            object o = null;
            // Without a live driver, completed keeps the caller's value, which ReinitializeDevice
            // passes in as 0.
            if(_weakRefDriver.IsAlive)
                completed = _driver.GetSingleResult(handle, ref o, ref size);

            if (completed > 0)
            {
                _elapsed = false;
                // With the default 1000 ms interval and a 10 ms sleep, the loop polls roughly a
                // hundred times before the timeout flag is set.
                _timer.Start();
                // IsConnected is the driver status set on every service, so the loop keeps polling
                // until the result is final, the timer fires or the driver closes.
                while (IsConnected && completed > 0 && !_elapsed)
                {
                    System.Threading.Thread.Sleep(10);
                    if (_weakRefDriver.IsAlive)
                        completed = _driver.GetSingleResult(handle, ref o, ref size);
                }

                if (completed < 0 || _elapsed)
                {
                    result = false;
                    // On error or timeout the handle is released in the driver, so the request
                    // does not stay pending there.
                    _driver.FreePendingRequest(handle);
                    if (_elapsed)
                    {
                        completed = (int)BACdocErrors.ErrorReceived; 
                        size = 30; //SERVICE_TIMEOUT
                    }
                }
                else
                {
                    result = true;
                }
            }
            // Also runs when the first poll already returned a final code and the timer was never
            // started.
            _timer.Stop();
            return result;
        }
    }
}
