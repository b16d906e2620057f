/*
 * Defines the BACnet event states, numbered 0 to 5 in listing order, and the status flag bit
 * positions, numbered 0 to 3.
 */
namespace JALBERIO.BACnet.Core
{
    public enum eBACnetEventState
    {
        Normal = 0,
        Fault,
        OffNormal,
        HighLimit,
        LowLimit,
        LifeSafetyAlarm
    }

    public enum eBACnetStatusFlags
    {
        InAlarm = 0,
        Fault,
        Overridden,
        OutOfService,
    }
}
