/*
 * Property for three notification priority bytes (to-offnormal, to-fault, to-normal), each kept in
 * its own field. The base receives a fixed length of 4 and an empty string, so the base
 * PropertyValue carries none of the priorities.
 */
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerPropNotificationPrio : BACnetCompilerProp, IBACnetCompilerPropNotificationPrio
    {
        /// <summary>
        /// Sempre fa 4 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropNotificationPrio = 4;

        private byte _ToOffNormal;

        private byte _ToFault;

        private byte _ToNormal;

        /// <summary>
        /// The caller chooses only the CDB position and the three priorities. ToOffNormal, ToFault
        /// and ToNormal return the arguments unchanged, with no range check.
        /// </summary>
        public BACnetCompilerPropNotificationPrio(ushort CDB_Position, byte ToOffNormal, byte ToFault, byte ToNormal) :
            base(CDB_Position, LENGTH_BACnetCompilerPropNotificationPrio, "")
        {
            _ToOffNormal = ToOffNormal;
            _ToFault = ToFault;
            _ToNormal = ToNormal;
        }

        public byte ToOffNormal
        {
            get
            {
                return _ToOffNormal;
            }
        }

        public byte ToFault
        {
            get
            {
                return _ToFault;
            }
        }

        public byte ToNormal
        {
            get
            {
                return _ToNormal;
            }
        }
    }
}
