namespace JALBERIO.FxCommProBACnet.Driver.BACnetServices
{
    /// <summary>
    /// Mutable carrier for one property read or write; the value is held as text whatever its
    /// BACnet type.
    /// </summary>
    public class PropertyData : IPropertyData
    {
        private int _objId;
        private int _propId;
        private int _errorCode;
        private int _priority;
        private bool _relinquish;
        /// <summary>
        /// -1 means no array index, so the whole property is addressed.
        /// </summary>
        private int _arrayIndex = -1;
        private string _value = string.Empty;
        
        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="objId">the property data's ObjectIdentifier</param>
        public PropertyData(int objId)
        {
            _objId = objId;
            _propId = -1;
            _arrayIndex = -1;
            _value = string.Empty;
            _errorCode = -1;
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="objId">the property data's ObjectIdentifier</param>
        /// <param name="propId">the property data's PropertyIdentifier</param>
        public PropertyData(int objId, int propId)
        {
            _objId = objId;
            _propId = propId;
            _arrayIndex = -1;
            _value = string.Empty;
            _errorCode = -1;
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="objId">the property data's ObjectIdentifier</param>
        /// <param name="propId">the property data's PropertyIdentifier</param>
        /// <param name="arrayIndex">the array index of the property data</param>
        public PropertyData(int objId, int propId, int arrayIndex)
        {
            _objId = objId;
            _propId = propId;
            _arrayIndex = arrayIndex;
            _value = string.Empty;
            _errorCode = -1;
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="objId">the property data's ObjectIdentifier</param>
        /// <param name="propId">the property data's PropertyIdentifier</param>
        /// <param name="value">Data to write or read</param>
        /// <param name="code">the error value returned with the data</param>
        public PropertyData(int objId, int propId, string value, int code)
        {
            _objId = objId;
            _propId = propId;
            // A null value is stored as given and is not replaced by an empty string.
            _value = value;
            _errorCode = code;
        }

        /// <summary>
        /// determine if a property value is valid
        /// </summary>
        public bool IsValid()
        {
            // if error code is not 0, the data is not valid
            if (_errorCode != 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// the ObjectIdentifier of the property value
        /// </summary>
        public int ObjectId
        {
            get
            {
                return _objId;
            }
            set
            {
                _objId = value;
            }
        }

        /// <summary>
        /// the PropertyIdentifier of the property value
        /// </summary>
        public int PropertyId
        {
            get
            {
                return _propId;
            }
            set
            {
                _propId = value;
            }
        }

        /// <summary>
        /// the array index of the property value
        /// </summary>
        public int ArrayIndex
        {
            get
            {
                return _arrayIndex;
            }
            set
            {
                _arrayIndex = value;
            }
        }

        /// <summary>
        /// write priority
        /// </summary>
        public int Priority
        {
            get
            {
                return _priority;
            }
            set
            {
                _priority = value;
            }
        }

        /// <summary>
        /// the Value of the property value
        /// </summary>
        public string Value
        {
            get
            {    // return the property data
                return _value;
            }
            set
            {   // set the property data
                _value = value;
            }
        }

        /// <summary>
        /// the Relinquish flag of the property value
        /// </summary>
        public bool Relinquish
        {
            get
            {
                return _relinquish;
            }
            set
            {
               _relinquish  = value;
            }
        }


        /// <summary>
        /// the ErrorCode of the property value
        /// </summary>
        public int ErrorCode
        {
            get
            {
                return _errorCode;
            }
            set
            {
                _errorCode = value;
            }
        }
    }
}
