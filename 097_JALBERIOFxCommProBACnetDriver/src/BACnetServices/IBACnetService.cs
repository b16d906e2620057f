using System.Collections.Generic;

namespace JALBERIO.FxCommProBACnet.Driver.BACnetServices
{
    /// <summary>
    /// List of the service families a driver may support
    /// </summary>
    public enum ServiceTypeEnum
    {
        objectAccess,
        FileAccess,
        RemoteDeviceManagement,
        // Members the callers use under these names.
        ObjectAccess = objectAccess,
        ObjectAccessService = objectAccess,
        ObjectService = objectAccess,
        IObjectAccessService = objectAccess,
        eObjectAccess = objectAccess,
        FileService = FileAccess,
        RemoteDeviceService = RemoteDeviceManagement,
        eRemoteDevice = RemoteDeviceManagement,
        eRemote_Device_Management = RemoteDeviceManagement,
        eDeviceManagement = RemoteDeviceManagement
    }

    /// <summary>
    /// Common base for every service a driver returns; IsConnected tracks the link state that the
    /// driver sets.
    /// </summary>
    public interface IBACnetService
    {
        string ServiceType { get; }
        bool IsConnected { get; set; }
    }
}
