/*
 * Reliability codes 0 to 10 are numbered implicitly in listing order, so ConfigurationError is 10.
 * Inserting a member would shift every value after it.
 */
namespace JALBERIO.BACnet.Core
{
    public enum eBACnetReliability
    {
        NoFaultDetected = 0,
        NoSensor,
        OverRange,
        UnderRange,
        OpenLoop,
        ShortedLoop,
        NoOutput,
        UnreliableOther,
        ProcessorError,
        MultistateFault,
        ConfigurationError,
    }
}
