/*
 * Sits between BACnetObject and the analog, binary and multistate classes shown here, adding
 * present value, status flags, event state and out-of-service to each of them.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class ProfileObject : BACnetObject
    { 
        /// <summary>
        /// CoreGenerator looks these up under the concrete class, for example
        /// o:BinaryValue/o:PresentValue/, never under o:ProfileObject, so each derived type's XML
        /// must contain them.
        /// </summary>
        private PresentValue _PresentValue;
        private StatusFlags _StatusFlags;
        private EventState _EventState;
        private OutOfService _OutOfService;

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual PresentValue PresentValue
        {
            get { return this._PresentValue; }
            set { this._PresentValue = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual StatusFlags StatusFlags
        {
            get { return this._StatusFlags; }
            set { this._StatusFlags = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual EventState EventState
        {
            get { return this._EventState; }
            set { this._EventState = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual OutOfService OutOfService
        {
            get { return this._OutOfService; }
            set { this._OutOfService = value; }
        }
    }
}
