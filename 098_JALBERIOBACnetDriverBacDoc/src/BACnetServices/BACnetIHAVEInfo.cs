/*
 * Holds one I-Have answer: the id of the device that reported it, the object id and the object
 * name, all set by the constructor and exposed read-only through IBACnetIHAVEInfo.
 */
using System;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    class BACnetIHAVEInfo : IBACnetIHAVEInfo
    {
        private int _deviceId;
        private int _objectId;
        private String _objectName = string.Empty;

        /// <summary>
        /// The name is stored as given, so a null argument replaces the string.Empty default.
        /// </summary>
        public BACnetIHAVEInfo(int d, int o, string name)
        {
            _deviceId = d;
            _objectId = o;
            _objectName = name;
        }

        #region IBACnetIHAVEInfo Members

        public int DeviceId
        {
            get { return _deviceId; }
        }

        public int ObjectId
        {
            get { return _objectId; }
        }

        public string ObjectName
        {
            get { return _objectName; }
        }

        #endregion
    }
}
