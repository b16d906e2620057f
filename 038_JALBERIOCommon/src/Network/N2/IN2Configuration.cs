/*
 * Per-device N2 queries: support and COS checks, export table mode, per-region point limits,
 * struct item info per type, supported region names per network item, and whether the custom
 * points tab is visible.
 */
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Network.N2
{
    public interface IN2Configuration
    {
        bool IsDeviceSupported(IDevice oDevice);
        bool IsCosSupported(IDevice oDevice);
        IN2StructItemInfo GetN2StructItemInfo(JALBERIO.Common.Types.IType oType);
        eCompileTableMode GetExportMode(IDevice oDevice);
        int  GetMaxNumOfPointsInRegion(IN2Region oN2Region, IDevice oDevice);
        bool IsCustomPointsTabVisible { get; }
        string[] GetRegionsSupportedByItem(JALBERIO.Common.Items.INetworkItem oNetworkItem, JALBERIO.Common.Devices.IDevice oDevice);
    }
}
