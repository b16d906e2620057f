/*
 * Remote device management covers discovery through WhoIs and WhoHas, which take sAddress and
 * eAddress, as well as device reinitialization, time synchronization and private transfers. WhoIs
 * and WhoHas return nothing, so anything they find can only be read through the list-returning Get
 * methods. The items in those lists expose only getters.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.FxCommProBACnet.Driver.BACnetServices
{
    /// <summary>
    /// Reinitialize device mode
    /// </summary>
    public enum ReinitializeType
    {
        /// <summary>
        /// Cold is implicitly 0 and Warm 1; Activate_Changes skips to 7.
        /// </summary>
        Cold,
        Warm,
        /// <summary>
        /// The BACnet reinitialized-state value that makes the device take new settings or firmware.
        /// </summary>
        Activate_Changes = 7,
    }

    public interface IBACnetDeviceInfo
    {
        int DeviceInstance { get; }
        int VendorId { get; }
        int NetworkNumber { get; }
        int MacAddress { get; }
    }

    public interface IBACnetIHAVEInfo
    {
        int DeviceId { get; }
        int ObjectId { get; }
        string ObjectName { get; }
    }

    public interface IBACnetPrivateTransfertInfo
    {
        int DeviceId { get; }
        int ServiceNumber { get; }
        int ValidDataSize { get; }
        byte[] Buffer { get; }
    }

    public interface IRemoteDeviceManagementService : IBACnetService
    {
        void WhoIs(int sAddress, int eAddress);
        void WhoHas(int sAddress, int eAddress, int objId);
        void WhoHas(int sAddress, int eAddress, string objName);
        List<IBACnetIHAVEInfo> GetReceivedIHAVE();
        List<IBACnetDeviceInfo> GetIdentifiedDevicesInfo();
        List<int> GetIdentifiedDevices();
        int ReinitializeDevice(int deviceid, ReinitializeType start, string pwd);
        void TimeSynchronization(bool useUTC);
        int PrivateTransfer(int deviceId, int serviceNumber, byte[] payload);
        /// <summary>
        /// Returns an int and delivers the received transfer through the out parameter.
        /// </summary>
        int GetReceivedPrivateTransfer(out IBACnetPrivateTransfertInfo info);
    }
}
