using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// Object reference plus property ID in 6 bytes. The type is stored as PropertyValue, as in the
    /// ObjectID property.
    /// </summary>
    public class BACnetCompilerPropObjectIDListObjRef : BACnetCompilerProp, IBACnetCompilerPropObjIDListObjRef
    {
        /// <summary>
        /// Sempre fa 6 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropListObjRef = 6;

        private uint _ObjInstanceNum;
        
        private ushort _PropertyID;

        /// <summary>
        /// Constructor per a crear una propietat que representa un ListObjRef
        /// </summary>
        /// <param name="CDB_Position"></param>
        /// <param name="ObjectType"></param>
        /// <param name="ObjectInstanceNum"></param>
        /// <param name="PropertyID"></param>
        public BACnetCompilerPropObjectIDListObjRef(ushort CDB_Position, ushort ObjectType, uint ObjectInstanceNum, ushort PropertyID) :
            base(CDB_Position, LENGTH_BACnetCompilerPropListObjRef, ObjectType)
        {
            _ObjInstanceNum = ObjectInstanceNum;
            _PropertyID = PropertyID;
        }

        public new ushort PropertyValue
        {
            get
            {
                return (ushort)base.PropertyValue;
            }
        }

        public uint ObjectInstanceNumber
        {
            get
            {
                return _ObjInstanceNum;
            }
        }

        public ushort PropertyID
        {
            get
            {
                return _PropertyID;
            }
        }
    }
}
