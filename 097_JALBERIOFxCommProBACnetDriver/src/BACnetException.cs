/*
 * Defines the exceptions the driver can raise for BACnet failures, all deriving from
 * ApplicationException. The standard and network exceptions each carry an int code that only their
 * two-argument constructor sets. The timeout exception carries a NetworkOperationInfo naming the
 * device, object type, object instance and property of the request that timed out.
 * NetworkOperationInfo exposes only getters, so its values are fixed once it is constructed.
 */
using System;

namespace JALBERIO.FxCommProBACnet.Driver
{
    public class BACnetStandardException : ApplicationException
    {
        /// <summary>
        /// Left at 0 by the message-only constructor, so ErrorCode reads 0 both then and when 0 is
        /// passed explicitly.
        /// </summary>
        private int _errorCode;

        public BACnetStandardException(string message)
            : base(message)
        {
        }

        public BACnetStandardException(string message, int errorCode)
            : base(message)
        {
            _errorCode = errorCode;
        }

        //Error Code Acssesor.  Error Code is overloaded to support either a Standard or an Extended Error Code.
        public int ErrorCode
        {
            get
            {
                return _errorCode;
            }
        }

    }

    public class BACnetNetworkException : ApplicationException
    {
        /// <summary>
        /// Left at 0 by the message-only constructor, as in BACnetStandardException.
        /// </summary>
        private int _networkErrorCode;

        public BACnetNetworkException(string message)
            : base(message)
        {
        }

        public BACnetNetworkException(string message, int errorCode)
            : base(message)
        {
            _networkErrorCode = errorCode;
        }
        // Network Error Code Acssesor.
        public int ErrorCode
        {
            get
            {
                return _networkErrorCode;
            }
        }

    }

    public class NetworkOperationInfo
    {
        private int _deviceId;
        private int _objType;
        private int _objInstance;
        private int _propId;

        /// <summary>
        /// All four values stay 0 with this constructor, and nothing can change them later.
        /// </summary>
        public NetworkOperationInfo()
        {
        }
        public NetworkOperationInfo(int deviceId, int objType, int objInstance, int propId)
        {
            _deviceId = deviceId;
            _objType = objType;
            _objInstance = objInstance;
            _propId = propId;
        }

        public int DeviceId
        {
            get
            {
                return _deviceId;
            }
        }

        public int ObjType
        {
            get
            {
                return _objType;
            }
        }

        public int ObjInstance
        {
            get
            {
                return _objInstance;
            }
        }

        public int PropId
        {
            get
            {
                return _propId;
            }
        }
    }

    public class BACnetNetworkTimeoutException : ApplicationException
    {
        private NetworkOperationInfo _requestInfo;

        /// <summary>
        /// The message is always "TimeOut"; requestInfo is kept as passed, null included, and
        /// handed back by NetworkOperationInfo.
        /// </summary>
        public BACnetNetworkTimeoutException(NetworkOperationInfo requestInfo)
            : base("TimeOut")
        {
            _requestInfo = requestInfo;
        }
        //Request information Acssesor.
        public NetworkOperationInfo NetworkOperationInfo
        {
            get
            {
                return _requestInfo;
            }
        }
    }
}
