/*
 * Holds no data. It gives short names to four LonNodeStatus state constants, so values read from
 * nodeState can be compared against these names directly.
 */
namespace JALBERIO.Network.LON
{
    /// <summary>
    /// Node states as LonNodeStatus.nodeState reports them.
    /// </summary>
    public struct LonNodeState
    {
        public const byte NODE_UNCONFIG  = LonNodeStatus.NODE_STATE_APPL_UNCONFIG;
        public const byte NODE_APPLILESS = LonNodeStatus.NODE_STATE_NO_APPL_UNCONFIG;
        public const byte Online         = LonNodeStatus.NODE_STATE_CFG_ONLINE;
        public const byte NODE_ABSENT    = LonNodeStatus.NODE_STATE_ABSENT;
    }
}
