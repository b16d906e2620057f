/*
 * Blocking LON device operations: profile, status and info queries, reset and wink, checks for
 * exploration and reachability, operating-mode changes and memory reads.
 */
using JALBERIO.Common;

namespace JALBERIO.Network.LON
{
    public interface ISynchLonNetworkDeviceEngine : INetworkDevice
    {
        ILonProfile getProfile(bool bulkMode);

        LonNodeStatus getNodeStatus();

        LonDeviceInfo GetNodeInfo();

        bool reset();
        bool wink();

        bool blockingIsExplored();

        int blockingSetOperatingMode(LonNodeMode mode);

        byte[] blockingReadMemory(ushort address, int length);

        bool blockingIsReachable();
    }
}
