using System;
using System.Collections.Generic;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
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

        /// <summary>
        /// The first signal type with that firmware ID and direction, or null.
        /// </summary>
        public SignalType this[byte fwID, eDirection dir]
        {
            get { return Find(delegate(SignalType oSign) { return oSign.FwID == fwID && pSameDirection(oSign.Direction, dir); }); }
        }

        /// <summary>
        /// The first signal type with that ID and direction, or null.
        /// </summary>
        public SignalType this[string sID, eDirection dir]
        {
            get { return Find(delegate(SignalType oSign) { return oSign.ID == sID && pSameDirection(oSign.Direction, dir); }); }
        }

        private static bool pSameDirection(eChannelDirection channelDir, eDirection dir)
        {
            return (dir == eDirection.Input && channelDir == eChannelDirection.Input) ||
                   (dir == eDirection.Output && channelDir == eChannelDirection.Output);
        }
    }
}
