/*
 * An FX network device that keeps a list of local bus devices, hands out free addresses for them
 * and can make all of their addresses consistent.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.DeviceNetwork
{
    public interface INetworkFXDevice : INetworkDevice
    {
        void AddLocalBusDevice(INetworkDevice oNetworkDevice);
        void RemoveLocalBusDevice(INetworkDevice oNetworkDevice);
        IReadOnlyList<INetworkDevice> LocalBusDevices { get;}
        byte GetFreeAddress(INetworkDevice oLocalBusDevice);

        void MakeAddressesConsistent();
    }
}
