using System;
using System.Collections.Generic;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    /// <summary>
    /// This is one N2 interface. The interface might be both com port
    /// or modem dial up.The sub types allow determine the type of this interface
    /// </summary>
    public interface IN2NetworkInterface : INetworkInterface, IDisposable
    {
        bool Contains( byte n2Address);
        bool AddDeviceByAddress(byte n2Address, int TimeOut);
        bool AddDeviceByAddress(byte n2Address, int TimeOut, bool noSerialBoardRead);
        bool AddDeviceByAddress(byte n2Address, int TimeOut, bool noSerialBoardRead, bool noIdentifyDevice);
        bool IsDeviceExistingOnTheNet(byte n2Address, int TimeOut);
        bool AddPassThroughDeviceByAddress(byte n2Address, int ScanTimeOut, int DeviceIDsTimeOut);
        /// <summary>
        /// fwVersion and supportedOperation are byte arrays shaped like FwVersionStream and
        /// SupportedOperationStream. The new device is returned rather than a bool.
        /// </summary>
        IN2NetworkDevice AddDeviceByData(byte n2Address, string name, int timeOut, UInt16 familyId, byte[] fwVersion, ushort customerId, bool isFxDevice, bool hexProtocolSupported, byte[] supportedOperation);

        /// <summary>
        /// Serial line type
        /// </summary>
        bool IsDialUp { get; }
        /// <summary>
        /// IsDialUp above and IsConnected below redeclare INetworkInterface members with the same
        /// signature, hiding them. One public implementation satisfies both.
        /// </summary>
        bool IsPhysicalSCI { get; }

        /// <summary>
        /// Has the Open command already been issue
        /// </summary>
        bool IsOpened
        {
            get;
        }

        /// <summary>
        /// Because we are using a dial up modem, since bus/star topology, although we still
        /// can handle several ethernet device connected on the ethernet/subnet, we can only handle
        /// one switch/serial device per dial up interface
        /// Cause the disconnect to happen
        /// </summary>
        bool IsConnected
        {
            get;
        }
               
        int Handle { get; }
        List<IN2NetworkDevice> Devices { get; }

        ICommProN2ValueProvider CommProN2ValueProvider
        {
            get;
        }
    }
}
