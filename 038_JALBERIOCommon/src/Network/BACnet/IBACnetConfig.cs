/*
 * Checks BACnet device support and returns object limits looked up by integer type id.
 */
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Network.BACnet
{
    public interface IBACnetConfig
    {
        bool IsDeviceSupported(IDevice oDevice);
        int GetObjectLimit(int objTypeId);
        void BuildObjectsLimit(string deviceName);
    }

}
