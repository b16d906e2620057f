/*
 * Holds one peer-to-peer object entry: its 32-bit object identifier, the instance and object type
 * split out of that identifier, an optional name, a live list of property entries and the
 * controller that owns it. The constructors that take an identifier derive the instance and type
 * from it once, through BACnetUtility. Later writes to Id therefore leave Instance and Type
 * unchanged. Two entries count as equal when they have the same owning controller device id and
 * MAC address, the same object id and the same type.
 */
using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.FxCommProBACnet.Driver;
namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    [Serializable()]
    class P2PObjectInfo : IP2PObjectInfo
    {
        #region IP2PObjectInfo Members
        int _id;
        int _instance;
        string _name;
        eBACnetObjectTypes _type;
        List<IP2PPropertyInfo> _IP2PpropertiesInfoList;
        IP2PControllerInfo _parent;
        /// <summary>
        /// Leaves id, instance and type at zero and name and parent null; only the property list is
        /// created.
        /// </summary>
        internal P2PObjectInfo()
        {
            _IP2PpropertiesInfoList = new List<IP2PPropertyInfo>();
        }
        /// <summary>
        /// Same as the named constructor below except that Name stays null.
        /// </summary>
        internal P2PObjectInfo(int id, IP2PControllerInfo parent)
        {
            _id = id;
            _instance = BACnetUtility.GetObjInstanceFromObjIdentifier(id);
            _type = (eBACnetObjectTypes)BACnetUtility.GetObjTypeFromObjIdentifier(id);
            _IP2PpropertiesInfoList = new List<IP2PPropertyInfo>();
            _parent = parent;
        }
        internal P2PObjectInfo(int id, string name, IP2PControllerInfo parent)
        {
            _id = id;
            _name = name;
            _instance = BACnetUtility.GetObjInstanceFromObjIdentifier(id);
            _type = (eBACnetObjectTypes)BACnetUtility.GetObjTypeFromObjIdentifier(id);
            _IP2PpropertiesInfoList = new List<IP2PPropertyInfo>();
            _parent = parent;
        }
        public int Id
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }

        public int Instance
        {
            get
            {
                return _instance;
            }
            set
            {
                _instance = value;
            }
        }

        public string Name
        {
            get
            {
                return _name;
            }
            internal set
            {
                _name = value;
            }
        }
        public eBACnetObjectTypes Type
        {
            get
            {
                return _type;
            }
            set
            {
                _type = value;
            }
        }

        /// <summary>
        /// Returns the stored list itself, so entries are added by calling Add on it; there is no
        /// setter to replace it.
        /// </summary>
        public List<IP2PPropertyInfo> Properties
        {
            get { return _IP2PpropertiesInfoList; }
        }

        public IP2PControllerInfo ParentController
        {
            get
            {
                return _parent;
            }
            set
            {
                _parent = value;
            }
        }

        /// <summary>
        /// This is a typed overload only; object.Equals and GetHashCode are not overridden. Name
        /// and properties are ignored. Both objects need a non-null ParentController, or the
        /// comparison throws NullReferenceException.
        /// </summary>
        public bool Equals(IP2PObjectInfo objectInfo)
        {
            return ((this.ParentController.DeviceId == objectInfo.ParentController.DeviceId) && (this.ParentController.MacAddress == objectInfo.ParentController.MacAddress) && (this.Id == objectInfo.Id) && (this.Type == objectInfo.Type));
        }

        #endregion
    }
}
