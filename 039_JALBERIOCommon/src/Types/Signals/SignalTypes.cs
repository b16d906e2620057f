using System;
using System.Collections.Generic;
using JALBERIO.Common.Signals;

namespace JALBERIO.Common.Types.Signals
{
    /// <summary>
    /// Signal types in insertion order, found by position or by type ID.
    /// </summary>
    [Serializable]
    public class SignalTypes : List<SignalType>
    {
        /// <summary>
        /// The first signal type with that ID, or null.
        /// </summary>
        public SignalType this[string sID]
        {
            get { return Find(delegate(SignalType oSign) { return oSign.ID == sID; }); }
        }
    }
}
