/*
 * A LON network item adding COV and heartbeat flags, a member index and a self documentation
 * separator.
 */
namespace JALBERIO.Common.Network.LON
{
    public interface ILONNetworkNV : ILONNetworkItem
    {
        bool HasCOV
        { get; set; }

        bool HasHeartBeat
        { get; set; }

        int MemberIndex
        { get; set; }

        eSelfDocumentationSeparator SelfDocumentationSeparator
        { get; set; }
    }
}
