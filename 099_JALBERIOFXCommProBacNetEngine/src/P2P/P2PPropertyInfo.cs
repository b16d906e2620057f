/*
 * Holds one property entry of a peer-to-peer object: a numeric property id, its value kept as a
 * string, and a reference back to the object that owns it. All three can be replaced later through
 * their setters.
 */
using System;
using JALBERIO.FxCommProBACnet.Driver;
namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    [Serializable()]
    class P2PPropertyInfo:IP2PPropertyInfo
    {
        #region IP2PPropertyInfo Members
        int _id;
        string _value;
        IP2PObjectInfo _parent;
        /// <summary>
        /// Leaves id at zero and value and parent null until the setters fill them.
        /// </summary>
        internal P2PPropertyInfo()
        {

        }
        internal P2PPropertyInfo(int id, string value, IP2PObjectInfo parent)
        {
            _id = id;
            _value = value;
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

        public string Value
        {
            get
            {
                return _value;
            }
            set
            {
                _value = value;
            }
        }

        public IP2PObjectInfo ParentObject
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
        #endregion
    }
}
