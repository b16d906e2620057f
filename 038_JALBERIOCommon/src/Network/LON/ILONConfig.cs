/*
 * Per-device LON queries: a support check and maximum NV and CP counts.
 */
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Network.LON
{
    public interface ILONConfig
    {
        bool IsDeviceSupported(IDevice oDevice);
        int  GetMaxNumNVS(IDevice oDevice);
        int  GetMaxNumCPS(IDevice oDevice);
    }
}
