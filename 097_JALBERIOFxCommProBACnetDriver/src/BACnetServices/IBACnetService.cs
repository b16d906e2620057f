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
