/*
 * Holds the description of one slave device found on a sub-network: address, device type,
 * connection type, attached flag and collision flag. All values are written only in the
 * constructor and are exposed through getter-only properties.
 */
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client
{
    internal class PasstrhuDeviceInfo : IPassthruDeviceInfo
    {
        private byte _address = 0;
        private eDeviceType _deviceType = 0;
        private ePassthruConnectionType _connectionType = 0;
        private bool _isAttached = false;

        /// <summary>
        /// Nothing can change this flag after construction. The sub-net procedure therefore first
        /// creates each entry with false, then replaces the entry with a new instance carrying true
        /// when its address answers the scan.
        /// </summary>
        private bool _IsInCollision = false;

        public PasstrhuDeviceInfo(byte Address, eDeviceType DeviceType, ePassthruConnectionType ConnectionType, bool IsAttached, bool IsInCollision)
        {
            _address = Address;
            _deviceType = DeviceType;
            _connectionType = ConnectionType;
            _isAttached = IsAttached;
            _IsInCollision = IsInCollision;
        }
        #region IPassthruDeviceInfo Members

        public byte Address
        {
            get
            {
                return _address;
            }
        }

        public eDeviceType DeviceType
        {
            get
            {
                return _deviceType;
            }
        }

        public ePassthruConnectionType ConnectionType
        {
            get
            {
                return _connectionType;
            }
        }

        public bool IsAttached
        {
            get
            {
                return _isAttached;
            }
        }

        public bool IsInCollision
        {
            get
            {
                return _IsInCollision;
            }
        }

        #endregion
    }
}
