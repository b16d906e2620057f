using System;

using JALBERIO.BACnet.Core;

namespace JALBERIO.BACnet.Core
{
    /// <summary>
    /// Represents a BACnet DateTime class, as stated within the spec.
    /// </summary>
    [Serializable()]
    public class BACnetDateTime
    {
        /// <summary>
        /// Pairs a date and a time; neither part is created here, so both start out null.
        /// </summary>
        private BACnetDate _Date;
        private BACnetTime _Time;

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual BACnetDate Date
        {
            get { return this._Date; }
            set { this._Date = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual BACnetTime Time
        {
            get { return this._Time; }
            set { this._Time = value; }
        }
    }
}
