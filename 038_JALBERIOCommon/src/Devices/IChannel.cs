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
        Triac
    }

    public enum eChannelType
    {
        Unknown,
        Analog,
        Digital,
        Universal
    }

    /// <summary>
    /// Universal is the first member, so it is the default value.
    /// </summary>
    public enum eChannelDirection
    {
        Universal,
        Input,
        Output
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
