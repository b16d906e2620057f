using System;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Commands bound to a network variable
    /// </summary>
    public enum eN2ProtocolCommand
    {
        /// <summary>
        /// Skip the item at token passing
        /// </summary>
        Disable = -1,

        /// <summary>
        /// Write a value to the upper level
        /// </summary>
        Write = 0,

        /// <summary>
        /// Set an override on the VMA
        /// </summary>
        Override,

        /// <summary>
        /// Read the value of the VMA
        /// </summary>
        Read,

        /// <summary>
        /// Disable an override on the VMA
        /// </summary>
        WriteAsOverride,

        // Members the callers use under these names.
        InvalidProcolCommand = 4,
        NULL = 5,
        IGNORE = 6,
        ReadTemp = 7,
        None = 8,
        OnDemandRead = 9,
        OverrideAcknowledge = 10,
        ReadOverride = 11,
    }

    /// <summary>
    /// Poll mode of an exported object
    /// </summary>
    public enum eN2PollMode
    {
        /// <summary>
        /// No polling of the object.
        /// </summary>
        NoPoll = 0,

        /// <summary>
        /// Update on change of value.
        /// </summary>
        Cov,

        /// <summary>
        /// Poll at the slow rate.
        /// </summary>
        Slow,

        /// <summary>
        /// Poll at the fast rate.
        /// </summary>
        Fast,

        /// <summary>
        /// Update on change of state.
        /// </summary>
        Cos,

        // Members the callers use under these names.
        Unknown = 5,
        eN2PollMode_HeartBeat = 6,
        eN2PollMode_On = 7,
        eN2PollMode_OffErrorOnly = 8,
        eN2PollMode_Off = 9,
        eN2PollMode_HeartBeatOnChanges = 10,
        eN2PollMode_OnChanges = 11,
        eN2PollMode_ReadHeartBeatOnChanges = 12,
        Algorithmic = 13,
        AlwaysPoll = 14,
        PollOnOverride = 15,
        OverrideCheck = 16,
    }

    /// <summary>
    /// N2 network item interface
    /// </summary>
    public interface IN2ObjectItem 
    {
        /// <summary>
        /// The protocol command to be used at network variable association level
        /// </summary>
        eN2ProtocolCommand ProtocolCommand { get; }

        /// <summary>
        /// The poll mode for this network variable on the attribute level
        /// </summary>
        eN2PollMode Mode { get; }

        /// <summary>
        /// Register number in decimal for this network variable
        /// </summary>
        string RegNumber { get; }

        /// <summary>
        /// Object number in decimal for this network variable
        /// </summary>
        string ObjNumber { get; } 

        /// <summary>
        /// Attribute number in decimal. The first set is reserved for the attributes of the referenced Struct Items
        /// </summary>
        string AttNumber { get; } 
    }
}
