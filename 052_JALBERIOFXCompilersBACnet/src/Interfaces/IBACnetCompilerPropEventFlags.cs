/*
 * Exposes the three event flag bytes, which the base value does not carry.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropEventFlags : IBACnetCompilerProp
    {
        byte EventEnable { get; }
        byte Ack { get; }
        byte NotifyType { get; }
    }
}
