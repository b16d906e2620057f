/*
 * The character set codes have an explicit gap (Ansi 0, Unicode 4), and the status codes run 0 to
 * 3.
 */
namespace JALBERIO.BACnet.Core
{
    public enum eBACnetFxCharSet 
    {
        Ansi=0,
        Unicode = 4,
    }

    public enum eBACnetFxStatus
    {
        Idle=0,
        Busy,
        Initialization,
        Working,
    }
}
