/*
 * Holds two parallel object-type enums with implicit numbers from 0 to 24 in the same order, so a
 * short name and its long form share a value.
 */
namespace JALBERIO.BACnet.Core
{
    /// <summary>
    /// These follow the BACnet object type codes. OBJECT_INVALID is set to -1, outside that range,
    /// so it cannot clash with a real type.
    /// </summary>
    public enum eBACnetObjectTypes
    {
        AI,
        AO,
        AV,
        BI,
        BO,
        BV,
        Calendar,
        Command,
        Device,
        EventEnrollment,
        File,
        Group,
        Loop,
        MSI,
        MSO,
        NotificationClass,
        Program,
        Schedule,
        Averaging,
        MSV,
        TrendLog,
        LifeSafetyPoint,
        LifeSafetyZone,
        Accumulator,
        PulseConverter,
        // No object type: the value a type field holds before it is set.
        OBJECT_INVALID = -1,
    }

    /// <summary>
    /// The order is the same as eBACnetObjectTypes but there is no invalid member, so a cast
    /// between the two keeps the meaning; for example, MSV and MultistateValue are both 19.
    /// </summary>
    public enum eBACnetObjectTypesSupported
    {
        AnalogInput,
        AnalogOutput,
        AnalogValue,
        BinaryInput,
        BinaryOutput,
        BinaryValue,
        Calendar,
        Command,
        Device,
        EventEnrollment,
        File,
        Group,
        Loop,
        MultistateInput,
        MultistateOutput,
        NotificationClass,
        Program,
        Schedule,
        Averaging,
        MultistateValue,
        TrendLog,
        LifeSafetyPoint,
        LifeSafetyZone,
        Accumulator,
        PulseConverter,
    }
}
