using System.Collections.Generic;

namespace JALBERIO.Common.Devices
{
    /// <summary>
    /// None is the first member, so it is the default value.
    /// </summary>
    public enum eCircuitType
    {
        None,
        Switch,
        Counter,
        Relay,
        InterlockedRelay,
        HighPriorityRelay,
        FailSafeRelay,
        Triac,

        // Members the callers use under these names.
        UNKNOWN = 8,
        T = 9,
        R = 10,
        HPR = 11,
        IR = 12,
        FSR = 13,
        eT = 14,
        eR = 15,
        eHPR = 16,
        eIR = 17,
        eFSR = 18,
        RESERVED = 19,
    }

    public enum eChannelType
    {
        Unknown,
        Analog,
        Digital,
        Universal,

        // Members the callers use under these names.
        AnalogType = 4,
        DigitalType = 5,
        eNone = 12,
        Thirdstate = 13,
        EXTERNAL_ANALOG_1 = 14,
        None = 15,
        AnalogInvalid = 16,
        Software = 17,
    }

    /// <summary>
    /// Universal is the first member, so it is the default value.
    /// </summary>
    public enum eChannelDirection
    {
        Universal,
        Input,
        Output,

        // Members the callers use under these names.
        Unspecified = 3,
        UNKNOWN = 4,
        eNone = 5,
        Unknown = 6,
    }
    
    /// <summary>
    /// Hardware channel description; InUse is the only writable member.
    /// </summary>
    public interface IChannel
    {
        int Id { get; }
        int ChannelNumber { get; }
        string Description { get; }
        eChannelType ChannelType { get; }
        eChannelDirection ChannelDirection { get; }
        int PINNumber { get; }
        eCircuitType CircuitType { get; }
        IEnumerable<IExternalDeviceType> SupportedExternalDeviceTypes { get; }
        bool InUse { get; set; }
    }
}
