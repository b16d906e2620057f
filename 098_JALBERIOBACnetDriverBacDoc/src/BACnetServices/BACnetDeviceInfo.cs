/*
 * Holds the identity of one discovered BACnet device: its instance number, vendor id, network
 * number and MAC address. The values are set once by the constructor and exposed read-only through
 * IBACnetDeviceInfo.
 */
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    class BACnetDeviceInfo : IBACnetDeviceInfo
    {
        private int _deviceInstance;
        private int _vendorId;
        private int _networkNumber;
        private int _macAddress;

        /// <summary>
        /// Parameters are stored in order: d becomes DeviceInstance, netNum NetworkNumber and
        /// macAdd MacAddress, with no range checks.
        /// </summary>
        public BACnetDeviceInfo(int d, int vendorId, int netNum, int macAdd)
        {
            _deviceInstance = d;
            _vendorId = vendorId;
            _networkNumber = netNum;
            _macAddress = macAdd;
        }
        #region IBACnetDeviceInfo Members

        public int DeviceInstance
        {
            get { return _deviceInstance; }
        }

        public int VendorId
        {
            get { return _vendorId; }
        }

        public int NetworkNumber
        {
            get { return _networkNumber; }
        }
        public int MacAddress
        {
            get { return _macAddress; }
        }
        #endregion
    }
}
