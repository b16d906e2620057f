/*
 * Describes an object a binding can name as client or server: its identity, BACnet type,
 * properties and owning controller.
 */
using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    public interface IP2PObjectInfo
    {
        int Id { get; }
        int Instance { get; }
        string Name { get;}
        eBACnetObjectTypes Type { get; }
        List<IP2PPropertyInfo> Properties { get; }
        IP2PControllerInfo ParentController { get; }
        bool Equals(IP2PObjectInfo objectInfo);
    }
}
