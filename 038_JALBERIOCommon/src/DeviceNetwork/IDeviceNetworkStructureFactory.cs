/*
 * Creates a network structure around a root FX device, and network devices under a parent either
 * from a reference key and N2 address or bound to an object.
 */
using JALBERIO.Utilities.Attributes;

namespace JALBERIO.Common.DeviceNetwork
{
    [Factory]
    public interface IDeviceNetworkStructureFactory
    {
        INetworkStructure CreateNetworkStructure(INetworkFXDevice oRootNetworkDevice);
        INetworkDevice CreateNetworkDevice(INetworkDevice oParentDevice, eNetworkDeviceType eDeviceType, string strReferenceKey, byte nN2Address);
        INetworkDevice CreateNetworkDevice(INetworkDevice oParentDevice, eNetworkDeviceType eDeviceType, object oBoundObject);
    }
}
