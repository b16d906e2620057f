/*
 * Wraps one installed serial port as a network interface and hands every bus operation to a shared
 * driver, passing the integer handle that the driver issued on Open. The constructor resolves the
 * port's COM name to its position among the system's port names. That index is what Open passes to
 * the driver. Open must succeed before Connect, the device-adding methods and LogicalAddress can
 * do useful work; until then, or after Close, the handle is -1. Devices found by identify queries,
 * or built from supplied data, are kept in one list keyed by bus address, and Close disposes and
 * empties that list.
 */
using System;
using System.Collections.Generic;
using int8 = System.SByte;
using uint8 = System.Byte;
using int16 = System.Int16;
using uint16 = System.UInt16;
using int32 = System.Int32;
using uint32 = System.UInt32;
using int64 = System.Int64;
using uint64 = System.UInt64;
using System.IO.Ports;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.CommPro.Connection;
using JALBERIO.Common.Types;

namespace JALBERIO.FXCommProN2.Server
{
    public class N2NetworkInterface: IN2NetworkInterface
    {
        //START BoardTypes+BoardConfig utilities
        const ushort N2_CONFIGURATION_ALLOWED = 0xFFF9;
        const ushort BOARD_ID = 0xFFFE;

        const ushort FTP_ALLOWED_MASK = 0x80;
        const ushort FTP_ALLOWED_SHIFT = 7;
        const ushort MAX_BUF_SIZE_MASK = 0xC0;
        const ushort MAX_BUF_SIZE_SHIFT = (ushort)5;
        const ushort MAX_BAUD_RATE_MASK = 0x1C;
        const ushort MAX_BAUD_RATE_SHIFT = 2;
        const ushort HEX_PROTOCOL_ALLOWED_MASK = 0x01;
        const ushort HEX_PROTOCOL_ALLOWED_SHIFT = 0;
        //END


        List<IN2NetworkDevice> devices;
        /// <summary>
        /// Only assigned by a successful Open, so CommProN2ValueProvider returns null until then.
        /// </summary>
        N2DeviceValueProvider _valueProvider;

        IN2NetworkDriver driver;

        /// <summary>
        /// -1 means not open; Open sets it through the driver's out parameter, and
        /// invalidateContainedObject resets it.
        /// </summary>
        int interfaceHandle;
        string interfaceName;
        string userName;

        ITypeBuilder typeBuilder;

        ISerialNetworkInterface _sciInfo;
        int _portIndex;

        bool _isOpened;
        bool _isConnected;
        /// <summary>
        /// Construction throws ApplicationException, from _CalculatePortIndex, when the COM name is
        /// not among the current system port names.
        /// </summary>
        internal N2NetworkInterface(IN2NetworkDriver driver, ITypeBuilder typeBuilder, ISerialNetworkInterface SciInfo)
        {
            this.driver = driver;
            this._sciInfo = SciInfo;
            _portIndex = _CalculatePortIndex();
            this.interfaceHandle = -1;
            this.interfaceName = SciInfo.COM;
            this.userName = SciInfo.Description;
            this.typeBuilder = typeBuilder;
            _isOpened = _isConnected = false;
            devices = new List<IN2NetworkDevice>();
        }
        public ICommProN2ValueProvider CommProN2ValueProvider
        {
            get
            {
                return this._valueProvider;
            }
        }
        /// <summary>
        /// The argument is cast to IN2NetworkDevice, so another INetworkDevice type throws
        /// InvalidCastException; a removed device is not disposed.
        /// </summary>
        public bool RemoveDevice(INetworkDevice dev)
        {
            if (devices.Contains((IN2NetworkDevice)dev))
            {
                devices.Remove((IN2NetworkDevice)dev);
                return true;
            }
            return false;

        }

        /// <summary>
        /// Returns the live list itself, so changes made by callers affect Contains and the add
        /// methods.
        /// </summary>
        public List<IN2NetworkDevice> Devices
        {
            get { return devices; }
        }

        public string Name
        {
            get
            {
                return _sciInfo.COM;
            }
        }

        public string UserName
        {
            get { return userName; }
            set { userName = value; }
        }

        public int Handle
        {
            get { return interfaceHandle; }
        }

        public int RuntimeBaudRate
        {
            get
            {

                // The handle is passed even when it is -1, so the result before Open depends on
                // the driver.
                return driver.RuntimeBaudRate(interfaceHandle);
            }
        }

        public string LogicalAddress
        {
            get
            {
                // Reading the address needs an open handle; a non-zero driver result is rethrown
                // as N2Exception carrying that code.
                if (interfaceHandle == -1)
                {
                    // throw Exception
                    throw new N2Exception(unchecked((int)0x8000006C));
                }

                String addr;
                int res = driver.GetInterfaceAddress(interfaceHandle, out addr);
                if (res != 0)
                {
                    throw new N2Exception(res);
                }
                return addr;
            }
            set
            {
                // N2NetworkInterface address cannot be changed
                throw new InvalidOperationException("An N2NetworkInterface cannot change its address");
            }
        }


        /// <summary>
        /// Returns the driver's result code, where 0 means success; calling Open while a handle is
        /// held throws instead of reopening.
        /// </summary>
        public int Open(int baudRate)
        {
            int res = -1;

            if (interfaceHandle != -1)
            {
                throw new N2Exception(unchecked((int)0x80000064));
            }

            res = driver.OpenInterface(_portIndex, baudRate, out interfaceHandle);

            if (res != 0)
            {
                _isOpened = false;
            }
            else
            {
                _isOpened = true;
                // A new provider bound to the new handle replaces any earlier one on each
                // successful Open.
                this._valueProvider = new N2DeviceValueProvider(driver, typeBuilder, this.interfaceHandle);
            }
            return res;
        }

        public bool ChangeRuntimeBaudRate(int newBaudRate)
        {
            return driver.ChangeRuntimeBaudRate(this.interfaceHandle, newBaudRate);            
        }

        /// <summary>
        /// Returns -1 without calling the driver when not open.
        /// </summary>
        public int Close()
        {
            int res = -1;
            if (interfaceHandle != -1)
            {
                res = driver.CloseInterface(interfaceHandle);
                // The handle is cleared and devices are disposed even when the driver's close
                // fails, so a failed Close leaves IsOpened true with a handle of -1.
                invalidateContainedObject();
                if (res != 0)
                {
                    _isOpened = true;
                }
                else
                {
                    _isOpened = false;
                }
            }

            return res;
        }

        /// <summary>
        /// Returns false without a driver call when not open; connectionString must be a string or
        /// the cast throws.
        /// </summary>
        public bool Connect(object connectionString)
        {
            if (interfaceHandle == -1) return false;

            int res = driver.Connect(interfaceHandle, (string)connectionString);
            if (res != 0)
            {
                _isConnected = false;
                return false;
            }
            else
            {
                _isConnected = true;
                return true;
            }
        }

        public bool Disconnect()
        {
            // A closed interface counts as already disconnected, so this returns true.
            if (interfaceHandle == -1) return true;
            int res = driver.Disconnect(interfaceHandle);
            if (res != 0)
            {
                _isConnected = true;
                return false;
            }
            else
            {
                _isConnected = false;
                return true;
            }

        }


        public bool IsDialUp
        {
            get
            {
                return _sciInfo.IsModem;
            }
        }

        public bool IsPhysicalSCI
        {
            get { return _sciInfo.IsPhysicalSCI; }
        }

        public bool IsOpened
        {
            get { return _isOpened; }
        }

        public bool IsConnected
        {
            get { return _isConnected; }
        }

        public bool Contains(byte n2Address)
        {
            // Each entry is cast to N2NetworkDevice, and its LogicalAddress goes through
            // Convert.ToByte, which throws if the value cannot be represented as a byte.
            foreach (N2NetworkDevice dev in devices)
            {
                if (n2Address == Convert.ToByte(dev.LogicalAddress))
                {
                    return true;
                }
            }

            return false;
        }

        public bool AddDeviceByAddress(byte n2Address, int TimeOut)
        {
            return this._AddDeviceByAddress(n2Address, TimeOut, false,false);
        }

        public bool AddDeviceByAddress(byte n2Address, int TimeOut, bool withoutSerialBoardRead)
        {
             return this._AddDeviceByAddress(n2Address, TimeOut, withoutSerialBoardRead,false);
        }
        public bool AddDeviceByAddress(byte n2Address, int TimeOut, bool withoutSerialBoardRead, bool withoutIdentifyDevice)
        {
            return this._AddDeviceByAddress(n2Address, TimeOut, withoutSerialBoardRead,withoutIdentifyDevice);
        }
        /// <summary>
        /// An address already in the list returns false with no bus query, so duplicates are never
        /// added. When identification is skipped, lt stays 0 and the device is built with that
        /// value; for example, withoutIdentifyDevice true gives res true and lt 0.
        /// </summary>
        bool _AddDeviceByAddress(byte n2Address, int TimeOut, bool withoutSerialRead, bool withoutIdentifyDevice)
        {
            bool res = false;
            Int32 lt = 0;
            if (!Contains(n2Address))
            {
                if (!withoutIdentifyDevice)
                {
                    res = (driver.IdentifyDevice(interfaceHandle, n2Address, out lt, TimeOut) == 0);
                }
                else
                {
                    res = true;
                }

                if (res)
                {
                    N2NetworkDevice dev = new N2NetworkDevice(driver, typeBuilder, interfaceHandle, n2Address, lt, withoutSerialRead);
                    devices.Add(dev);

                }
            }
            return res;
        }

        /// <summary>
        /// No bus query is made; returns null when the address is already present.
        /// </summary>
        public IN2NetworkDevice AddDeviceByData(byte n2Address, string name, int timeOut, ushort familyId,
                                               byte[] fwVersion, ushort customerId, bool isFxDevice, bool hexProtocolSupported,
                                               byte[] supportedOperation)
        {
            N2NetworkDevice dev = null;
            if (!Contains(n2Address))
            {
                dev = new N2NetworkDevice(driver, typeBuilder, interfaceHandle, n2Address, name, familyId, fwVersion, customerId,
                                  isFxDevice, hexProtocolSupported, supportedOperation);
                devices.Add(dev);
            }
            return dev;
        }

        public bool IsDeviceExistingOnTheNet(byte n2Address, int TimeOut)
        {
            // A listed address returns true without querying the bus; otherwise one identify query
            // with TimeOut decides.
            if (!Contains(n2Address))
            {
                Int32 lt;
                if (driver.IdentifyDevice(interfaceHandle, n2Address, out lt, TimeOut) == 0)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return true;
            }
        }


        public bool AddPassThroughDeviceByAddress(byte n2Address, int ScanTimeOut, int DeviceIDsTimeOut)
        {
            if (!Contains(n2Address))
            {
                Int32 lt;
                if (driver.IdentifyDevice(interfaceHandle, n2Address, out lt, ScanTimeOut) == 0)
                {
                    // TimeOut settings when having to do with Pass Through
                    driver.SetNetworkParameters(interfaceHandle, DeviceIDsTimeOut, Int32.MaxValue);
                    N2NetworkDevice dev = new N2NetworkDevice(driver, typeBuilder, interfaceHandle, n2Address, lt);
                    devices.Add(dev);
                    return true;
                }
                else
                {
                    return false;
                }

            }
            // An address already in the list returns false, as does a failed identify query.
            return false;
        }
        public void Dispose()
        {
            Close();
        }

        /// <summary>
        /// The handle is reset first, then each device is disposed, then the list is emptied, so
        /// Contains finds nothing afterwards.
        /// </summary>
        private void invalidateContainedObject()
        {
            this.interfaceHandle = -1;
            foreach (N2NetworkDevice dev in devices)
            {
                dev.Dispose();
            }
            devices.Clear();
        }

        /// <summary>
        /// The index is the position of an exact, case-sensitive match of the COM name in the array
        /// from SerialPort.GetPortNames.
        /// </summary>
        private int _CalculatePortIndex()
        {
            string[] ports = SerialPort.GetPortNames();
            for (int i = 0; i < ports.Length; i++)
            {
                if (ports[i] == _sciInfo.COM)
                {
                    return i;
                }
            }
            // COM_Not_Installed
            throw new ApplicationException();
        }
    }
}
