// Stand-in for the BacDoc BACnet stack's COM interop (JALBERIOBacDocLib): the driver object, answering from BacDocNetwork.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace JALBERIOBacDocLib
{
    /// <summary>
    /// Request methods and ReinitializeDevice look up a device in BacDocNetwork.Current and run the
    /// service at once under the driver lock and the device's lock, storing a Result under a new
    /// handle that GetSingleResult or GetMultipleResult removes and returns (-123 for an unknown
    /// handle). Open must come first: while closed, requests return NOT_OPENED, Who-Is and time
    /// sync do nothing, and Close drops pending results. getDevices and GetDevicesInfo report the
    /// last WhoIs; WhoHas records lines only after EnableIHAVERecording. Private transfer replies
    /// queue with their sender and are dequeued together.
    /// </summary>
    public interface IBacDocDriver
    {
        int Open(uint connectionType);
        void Close();
        int RequestReadProperty(uint deviceId, uint objType, uint objInstance, uint propId, uint arrayIndex);
        int RequestReadPropertyByAddress(uint network, uint mac, ref object ipAddress, uint udpPort, uint port,
                                         uint objType, uint objInstance, uint propId, uint arrayIndex);
        int RequestReadPropertyMultiple(uint deviceId, ref object objIds, ref object propIds, ref object arrayIndexes);
        int RequestWriteProperty(uint deviceId, uint objType, uint objInstance, uint propId, uint arrayIndex,
                                 uint priority, int dataType, ref object value);
        int RequestWritePropertyByAddress(uint network, uint mac, ref object ipAddress, uint udpPort, uint port,
                                          uint objType, uint objInstance, uint propId, uint arrayIndex,
                                          uint priority, int dataType, ref object value);
        int GetSingleResult(int handle, ref object value, ref int errorCode);
        int GetMultipleResult(int handle, ref object value, ref int errorCode);
        void FreePendingRequest(int handle);
        void WhoIs(uint lowLimit, uint highLimit);
        void WhoHas(uint lowLimit, uint highLimit, int objId, ref object objName);
        void EnableIHAVERecording();
        int GetReceivedIHAVE(ref object info);
        void GetDevicesInfo(ref object info);
        void getDevices(ref object devices);
        int ReinitializeDevice(uint deviceId, ushort state, ref object password);
        void TimeSynch(bool useUTC);
        int UnConfirmPrivateTransfer(uint deviceId, uint serviceNumber, ref object payload);
        int GetReceivedConfirmPrivateTransfer(ref int deviceId, ref int serviceNumber, ref int dataSize, ref object data);
        int AtomicReadFile(uint deviceId, uint fileInstance, uint start, ref short count, ref object data);
        int AtomicWriteFile(uint deviceId, uint fileInstance, ref uint start, short count, ref object data);
    }

    /// <summary>
    /// Requests complete at once against the devices of BacDocNetwork.Current; results are kept by
    /// handle until fetched or freed. Nothing answers while the driver is closed.
    /// </summary>
    public class BacDocDriverClass : IBacDocDriver
    {
        private const int ERROR_RECEIVED = -118;
        private const int NOT_OPENED = -136;
        private const int UNKNOWN_OBJECT = 31;
        private const int TIMEOUT = 30;
        /// <summary>
        /// Returned by AtomicReadFile once the whole file has been read.
        /// </summary>
        private const int END_OF_FILE = 25;

        private class Result
        {
            public int Completed;
            public int ErrorCode;
            public object Value;
        }

        private readonly object _lock = new object();
        private readonly Dictionary<int, Result> _results = new Dictionary<int, Result>();
        private readonly List<BacDocDevice> _identified = new List<BacDocDevice>();
        private readonly List<string> _iHaves = new List<string>();
        private readonly Queue<byte[]> _privateTransfers = new Queue<byte[]>();
        private readonly Queue<int> _privateTransferSenders = new Queue<int>();
        private int _nextHandle = 1;
        private bool _opened;
        private bool _recordIHave;

        public int Open(uint connectionType)
        {
            lock (_lock)
            {
                _opened = true;
                return 0;
            }
        }

        public void Close()
        {
            lock (_lock)
            {
                _opened = false;
                _results.Clear();
            }
        }

        public int RequestReadProperty(uint deviceId, uint objType, uint objInstance, uint propId, uint arrayIndex)
        {
            return _request(BacDocNetwork.Current.FindDevice((int)deviceId), delegate(BacDocDevice d, Result r)
            {
                _read(d, (int)objType, (int)objInstance, (int)propId, (int)arrayIndex, r);
            });
        }

        public int RequestReadPropertyByAddress(uint network, uint mac, ref object ipAddress, uint udpPort, uint port,
                                                uint objType, uint objInstance, uint propId, uint arrayIndex)
        {
            BacDocDevice device = BacDocNetwork.Current.FindDeviceByAddress((int)network, (int)mac);
            return _request(device, delegate(BacDocDevice d, Result r)
            {
                // Instance 4194303 stands for the device object of whichever device answers.
                int instance = (objType == BacDocDevice.DEVICE_TYPE && objInstance == 4194303) ? d.Instance : (int)objInstance;
                _read(d, (int)objType, instance, (int)propId, (int)arrayIndex, r);
            });
        }

        public int RequestReadPropertyMultiple(uint deviceId, ref object objIds, ref object propIds, ref object arrayIndexes)
        {
            int[] objs = (int[])objIds;
            int[] props = (int[])propIds;
            int[] indexes = (int[])arrayIndexes;
            return _request(BacDocNetwork.Current.FindDevice((int)deviceId), delegate(BacDocDevice d, Result r)
            {
                StringBuilder sb = new StringBuilder();
                for (int i = 0; i < objs.Length; i++)
                {
                    int type = (objs[i] >> 22) & 0x3FF;
                    int instance = objs[i] & 0x3FFFFF;
                    int error;
                    string text = d.ReadMultipleText(type, instance, props[i], indexes[i], out error);
                    sb.Append(objs[i].ToString(CultureInfo.InvariantCulture)).Append('\t');
                    sb.Append(error == 0 ? text : "%ERROR," + error.ToString(CultureInfo.InvariantCulture));
                    sb.Append("\r\n");
                }
                r.Value = sb.ToString();
            });
        }

        public int RequestWriteProperty(uint deviceId, uint objType, uint objInstance, uint propId, uint arrayIndex,
                                        uint priority, int dataType, ref object value)
        {
            object written = value;
            return _request(BacDocNetwork.Current.FindDevice((int)deviceId), delegate(BacDocDevice d, Result r)
            {
                _write(d, (int)objType, (int)objInstance, (int)propId, (int)priority, dataType, written, r);
            });
        }

        public int RequestWritePropertyByAddress(uint network, uint mac, ref object ipAddress, uint udpPort, uint port,
                                                 uint objType, uint objInstance, uint propId, uint arrayIndex,
                                                 uint priority, int dataType, ref object value)
        {
            object written = value;
            BacDocDevice device = BacDocNetwork.Current.FindDeviceByAddress((int)network, (int)mac);
            return _request(device, delegate(BacDocDevice d, Result r)
            {
                _write(d, (int)objType, (int)objInstance, (int)propId, (int)priority, dataType, written, r);
            });
        }

        public int GetSingleResult(int handle, ref object value, ref int errorCode)
        {
            return _fetch(handle, ref value, ref errorCode);
        }

        public int GetMultipleResult(int handle, ref object value, ref int errorCode)
        {
            return _fetch(handle, ref value, ref errorCode);
        }

        public void FreePendingRequest(int handle)
        {
            lock (_lock)
            {
                _results.Remove(handle);
            }
        }

        public void WhoIs(uint lowLimit, uint highLimit)
        {
            lock (_lock)
            {
                _identified.Clear();
                if (!_opened)
                {
                    return;
                }
                foreach (BacDocDevice d in BacDocNetwork.Current.Devices)
                {
                    if (d.Online && d.Instance >= lowLimit && d.Instance <= highLimit)
                    {
                        _identified.Add(d);
                    }
                }
            }
        }

        public void WhoHas(uint lowLimit, uint highLimit, int objId, ref object objName)
        {
            string name = objName as string;
            lock (_lock)
            {
                if (!_opened || !_recordIHave)
                {
                    return;
                }
                foreach (BacDocDevice d in BacDocNetwork.Current.Devices)
                {
                    if (!d.Online || d.Instance < lowLimit || d.Instance > highLimit)
                    {
                        continue;
                    }
                    BacDocObject o = (objId != -1) ? d.FindObject((objId >> 22) & 0x3FF, objId & 0x3FFFFF) : d.FindObjectByName(name);
                    if (o != null)
                    {
                        _iHaves.Add(string.Format(CultureInfo.InvariantCulture, "{0} {1:X8} {2}", d.Instance, o.Identifier, o.Name));
                    }
                }
            }
        }

        public void EnableIHAVERecording()
        {
            lock (_lock)
            {
                _recordIHave = true;
            }
        }

        /// <summary>
        /// Hands over every I-Have line recorded so far; the return value is what is left (none).
        /// </summary>
        public int GetReceivedIHAVE(ref object info)
        {
            lock (_lock)
            {
                if (_iHaves.Count > 0)
                {
                    info = string.Join("\r\n", _iHaves.ToArray()) + "\r\n";
                    _iHaves.Clear();
                }
                return 0;
            }
        }

        /// <summary>
        /// One line per device that answered the last Who-Is: "instance,vendor,network,MAC in hex".
        /// </summary>
        public void GetDevicesInfo(ref object info)
        {
            lock (_lock)
            {
                StringBuilder sb = new StringBuilder();
                foreach (BacDocDevice d in _identified)
                {
                    sb.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},{3:X}\r\n", d.Instance, d.VendorId, d.Network, d.Mac);
                }
                info = sb.ToString();
            }
        }

        public void getDevices(ref object devices)
        {
            lock (_lock)
            {
                int[] list = new int[_identified.Count];
                for (int i = 0; i < list.Length; i++)
                {
                    list[i] = _identified[i].Instance;
                }
                devices = list;
            }
        }

        public int ReinitializeDevice(uint deviceId, ushort state, ref object password)
        {
            return _request(BacDocNetwork.Current.FindDevice((int)deviceId), delegate(BacDocDevice d, Result r)
            {
                d.Reinitialize(state);
            });
        }

        public void TimeSynch(bool useUTC)
        {
            lock (_lock)
            {
                if (!_opened)
                {
                    return;
                }
                DateTime now = useUTC ? DateTime.UtcNow : DateTime.Now;
                foreach (BacDocDevice d in BacDocNetwork.Current.Devices)
                {
                    if (d.Online)
                    {
                        d.SetTime(now);
                    }
                }
            }
        }

        public int UnConfirmPrivateTransfer(uint deviceId, uint serviceNumber, ref object payload)
        {
            byte[] request = (byte[])payload;
            lock (_lock)
            {
                if (!_opened)
                {
                    return NOT_OPENED;
                }
                BacDocDevice d = BacDocNetwork.Current.FindDevice((int)deviceId);
                if (d != null && d.Online)
                {
                    byte[] reply = d.PrivateTransfer((int)serviceNumber, request);
                    if (reply != null)
                    {
                        _privateTransfers.Enqueue(reply);
                        _privateTransferSenders.Enqueue(d.Instance);
                    }
                }
                return 0;
            }
        }

        /// <summary>
        /// Returns 1 with the oldest reply received, or 0 when none is waiting.
        /// </summary>
        public int GetReceivedConfirmPrivateTransfer(ref int deviceId, ref int serviceNumber, ref int dataSize, ref object data)
        {
            lock (_lock)
            {
                if (_privateTransfers.Count == 0)
                {
                    return 0;
                }
                byte[] reply = _privateTransfers.Dequeue();
                deviceId = _privateTransferSenders.Dequeue();
                serviceNumber = BacDocDevice.JOB_SERVICE;
                dataSize = reply.Length;
                data = reply;
                return 1;
            }
        }

        public int AtomicReadFile(uint deviceId, uint fileInstance, uint start, ref short count, ref object data)
        {
            lock (_lock)
            {
                BacDocDevice d = _reachable((int)deviceId);
                if (d == null)
                {
                    return ERROR_RECEIVED;
                }
                byte[] file = d.GetFile((int)(fileInstance & 0x3FFFFF));
                if (file == null)
                {
                    return UNKNOWN_OBJECT;
                }
                if (start >= file.Length)
                {
                    count = 0;
                    return END_OF_FILE;
                }
                int n = Math.Min(count, file.Length - (int)start);
                byte[] chunk = new byte[n];
                Array.Copy(file, (int)start, chunk, 0, n);
                count = (short)n;
                data = chunk;
                return 0;
            }
        }

        public int AtomicWriteFile(uint deviceId, uint fileInstance, ref uint start, short count, ref object data)
        {
            lock (_lock)
            {
                BacDocDevice d = _reachable((int)deviceId);
                if (d == null)
                {
                    return ERROR_RECEIVED;
                }
                if (!d.WriteFile((int)(fileInstance & 0x3FFFFF), (int)start, (byte[])data, count))
                {
                    return UNKNOWN_OBJECT;
                }
                return 0;
            }
        }

        #region private

        private delegate void Service(BacDocDevice device, Result result);

        private BacDocDevice _reachable(int deviceId)
        {
            BacDocDevice d = BacDocNetwork.Current.FindDevice(deviceId);
            return (_opened && d != null && d.Online) ? d : null;
        }

        /// <summary>
        /// A device that does not answer leaves the request timed out.
        /// </summary>
        private int _request(BacDocDevice device, Service service)
        {
            lock (_lock)
            {
                if (!_opened)
                {
                    return NOT_OPENED;
                }
                Result r = new Result();
                if (device == null || !device.Online)
                {
                    r.Completed = ERROR_RECEIVED;
                    r.ErrorCode = TIMEOUT;
                }
                else
                {
                    lock (device)
                    {
                        service(device, r);
                    }
                }
                int handle = _nextHandle++;
                _results[handle] = r;
                return handle;
            }
        }

        private int _fetch(int handle, ref object value, ref int errorCode)
        {
            lock (_lock)
            {
                Result r;
                if (!_results.TryGetValue(handle, out r))
                {
                    return -123;
                }
                _results.Remove(handle);
                value = r.Value;
                errorCode = r.ErrorCode;
                return r.Completed;
            }
        }

        private static void _read(BacDocDevice d, int objType, int instance, int propId, int arrayIndex, Result r)
        {
            int error;
            object value = d.ReadSingle(objType, instance, propId, arrayIndex, out error);
            if (error != 0)
            {
                r.Completed = ERROR_RECEIVED;
                r.ErrorCode = error;
            }
            else
            {
                r.Value = value;
            }
        }

        private static void _write(BacDocDevice d, int objType, int instance, int propId, int priority, int dataType, object value, Result r)
        {
            int error = d.Write(objType, instance, propId, priority, dataType == 0 ? null : value);
            if (error != 0)
            {
                r.Completed = ERROR_RECEIVED;
                r.ErrorCode = error;
            }
        }

        #endregion
    }
}
