/*
 * Property for event flags. The three flag bytes live in their own fields. The base holds a fixed
 * length of 1 and an empty string as its value, so readers must use EventEnable, Ack and
 * NotifyType rather than the base PropertyValue.
 */
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerPropEventFlags : BACnetCompilerProp, IBACnetCompilerPropEventFlags
    {
        /// <summary>
        /// Sempre fa 1 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropEventFlags = 1;

        private byte _EventEnable;

        private byte _Ack;

        private byte _NotifyType;

        /// <summary>
        /// The caller chooses only the CDB position for the base. The length and the base value are
        /// fixed, and the three bytes are stored unchanged.
        /// </summary>
        public BACnetCompilerPropEventFlags(ushort CDB_Position, byte EventEnable, byte Ack, byte NotifyType) :
            base(CDB_Position, LENGTH_BACnetCompilerPropEventFlags, "")
        {
            _EventEnable = EventEnable;
            _Ack = Ack;
            _NotifyType = NotifyType;
        }

        public byte EventEnable
        {
            get
            {
                return _EventEnable;
            }
        }

        public byte Ack
        {
            get
            {
                return _Ack;
            }
        }

        public byte NotifyType
        {
            get
            {
                return _NotifyType;
            }
        }
    }
}
