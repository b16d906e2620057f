/*
 * Carries one private-transfer result: the device id, the service number and a byte buffer with a
 * count of its meaningful bytes. Values are fixed at construction and exposed read-only.
 */
using System;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    class BACnetPrivateTransfertInfo: IBACnetPrivateTransfertInfo
    {
        private int _deviceId;
        private int _serviceNumber;
        private int _validDataSize;
        private byte[] _buffer;

        /// <summary>
        /// Leaves every field at its default: ids and size are zero and Buffer is null.
        /// </summary>
        public BACnetPrivateTransfertInfo()
        {
        }

        /// <summary>
        /// The buffer reference is kept as passed, and nSize is not checked against its length;
        /// readers should use ValidDataSize, not buf.Length, to know how many bytes count.
        /// </summary>
        public BACnetPrivateTransfertInfo(int devId, int svn, int nSize, byte[] buf)
        {
            _deviceId = devId;
            _serviceNumber = svn;
            _validDataSize = nSize;
            _buffer = buf;
        }

        #region IBACnetPrivateTransfertInfo Members

        public int DeviceId
        {
            get { return _deviceId; }
        }


        public int ServiceNumber
        {
            get { return _serviceNumber; }
        }

        public int ValidDataSize
        {
            get { return _validDataSize; }
        }

        public byte[] Buffer
        {
            get { return _buffer; }
        }
        #endregion
    }
}
