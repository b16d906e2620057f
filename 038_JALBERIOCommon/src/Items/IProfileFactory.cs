/*
 * Creates network and device items from a storage type, name, type and direction. It converts a
 * device item from volatile to permanent or back within a container element. It also creates
 * network and device profiles.
 */
using System;

using JALBERIO.Common.Application;

using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    [Factory]
    public interface IProfileFactory
    {
        INetworkItem CreateNetworkItem(eStorageType storageType, String name, IType type, eDirection direction);
        IDeviceItem CreateDeviceItem(eStorageType storageType, String name, IType type, eDirection direction);
        IDeviceItem ConvertToPermanent(IContainerElement oContainerElement, IDeviceItem volatileItem);
        IDeviceItem ConvertToVolatile(IContainerElement oContainerElement, IDeviceItem permanentItem);

        INetworkProfile CreateNetworkProfile();

        IProfile<IDeviceItem> CreateDeviceProfile();
    }
}
