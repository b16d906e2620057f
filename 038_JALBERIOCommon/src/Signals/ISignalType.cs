using System;
using System.Collections.Generic;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Signals
{
    /// <summary>
    /// A type that describes a signal channel.
    /// </summary>
    public interface ISignalType : IType
    {
        eChannelDirection Direction { get; }
        /// <summary>
        /// A byte firmware ID; this ID together with direction is the key for ISignalTypes.
        /// </summary>
        Byte FwID { get; }
        eChannelType ChannelType { get; }
        string SignalName { get; }
    }

    /// <summary>
    /// List of signal types, looked up by the pair of ID and direction.
    /// </summary>
    public interface ISignalTypes : JALBERIO.Utilities.Collections.Generics.IReadOnlyList<ISignalType>, ICloneable
    {
        ///<summary>
        ///<param name=signID>Signal's ID</param>
        ///<param name=dir></param>
        ///<returns>Signal's info based in type ID and Signal direction</returns>
        ///</summary>
        ISignalType this[Byte signID, eChannelDirection dir] { get; }
        /// <summary>
        /// Unlike the other read-only lists, this one can be added to.
        /// </summary>
        void Add(ISignalType signType);
    }
}
