/*
 * Describes a controller that can join P2P bindings: device, MAC and network numbers, name,
 * family, network status, its objects and supported-service flags.
 */
using System.Collections.Generic;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    public interface IP2PControllerInfo
    { 
        bool IsFx { get; }
        int DeviceId { get; }
        int MacAddress { get; }
        int NetworkNumber { get; }
        string Name { get;  }
        ushort FamilyID { get; }
        NetworkStatus NetworkStatus { get; }
        List<IP2PObjectInfo> Objects { get; }
        List<bool> SupportedServices { get; }
        bool Equals(IP2PControllerInfo controllerInfo);
	}

}
