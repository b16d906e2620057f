/*
 * Describes one BACnet object to compile. The constructor fixes its CDB version, object type,
 * instance number and name, and starts an empty property list that can be filled or replaced.
 * Utils.SortByObjectType orders lists of these objects, and Utils.SortByCDB_Position orders their
 * Properties lists.
 */
using System.Collections.Generic;
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerObject : IBACnetCompilerObj
    {
        private byte _CDB_Version;
        private ushort _ObjType;
        private uint _ObjectID;
        private string _ObjName;
        private List<IBACnetCompilerProp> _PropertiesList;

        /// <summary>
        /// Every argument is stored as given, with no range or null checks. The instance number
        /// comes back through ObjectInstanceNumber.
        /// </summary>
        public BACnetCompilerObject(byte CDB_Version, ushort ObjectType, uint ObjectInstanceNumber, string ObjectName)
        {
            _CDB_Version = CDB_Version;
            _ObjType = ObjectType;
            _ObjectID = ObjectInstanceNumber;
            _ObjName = ObjectName;
            _PropertiesList = new List<IBACnetCompilerProp>();

        }
        public byte CDB_Version
        {
            get
            {
                return _CDB_Version;
            }
        }

        public ushort ObjectType
        {
            get
            {
                return _ObjType;
            }
        }

        public string ObjectName
        {
            get
            {
                return _ObjName;
            }
        }

        public uint ObjectInstanceNumber
        {
            get
            {
                return _ObjectID;
            }
        }

        public System.Collections.Generic.List<IBACnetCompilerProp> Properties
        {
            get
            {
                return _PropertiesList;
            }
            // Replacing the list drops every property added so far. Sorting or adding through the
            // getter changes the object's own list in place.
            set
            {
                _PropertiesList = value;
            }
        }
    }
}
