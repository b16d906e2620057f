/*
 * Abstract base for the compiler property kinds. The constructor sets the CDB ordering position,
 * the length in bytes and an untyped value once. Several subclasses pass a fixed length constant
 * and hide PropertyValue behind a typed getter that casts the stored object back.
 */
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public abstract class BACnetCompilerProp : IBACnetCompilerProp
    {
        private ushort _Length;
        private ushort _CDB_Position;        
        private object _PropertyValue;

        public BACnetCompilerProp(ushort CDB_OrderingPosition, ushort ValueLength, object PropertyValue)
        {
            _CDB_Position = CDB_OrderingPosition;
            _Length = ValueLength;
            _PropertyValue = PropertyValue;
        }

        public ushort Length
        {
            get
            {
                return _Length;
            }
        }

        public ushort CDB_Position
        {
            get
            {
                return _CDB_Position;
            }
        }

        public object PropertyValue
        {
            get
            {
                return _PropertyValue;
            }
        }
    }
}
