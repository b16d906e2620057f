using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// Object identifier in 4 bytes. The type is stored as PropertyValue and the instance number is
    /// kept apart.
    /// </summary>
    public class BACnetCompilerPropObjectID : BACnetCompilerProp, IBACnetCompilerPropObjID
    {
        /// <summary>
        /// Sempre fa 4 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropObjectID = 4;

        private uint _ObjInstanceNum;
        
        /// <summary>
        /// Constructor per a crear una propietat que representa un ObjectID
        /// </summary>
        /// <param name="CDB_Position"></param>
        /// <param name="ObjectType"></param>
        /// <param name="ObjectInstanceNum"></param>
        public BACnetCompilerPropObjectID(ushort CDB_Position, ushort ObjectType, uint ObjectInstanceNum) :
            base(CDB_Position, LENGTH_BACnetCompilerPropObjectID, ObjectType)
        {
            _ObjInstanceNum = ObjectInstanceNum;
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
    }
}
