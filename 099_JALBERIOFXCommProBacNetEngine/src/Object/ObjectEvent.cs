/*
 * Event data for BACnet object events, in three levels. ObjectBaseEventArgs carries the object and
 * status, ObjectEventArgs adds the operation that ran, and ObjectPropertyEventArgs adds a property
 * id, an error code and a value string. Each level passes its fields up through the base
 * constructor, and none can change after construction.
 */
using System;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Object
{
    public class ObjectBaseEventArgs : EngineEventArgs
    {
        ICommProObject _object;

        public ObjectBaseEventArgs(ICommProObject obj, OperationStatus ops)
            : base(ops)
        {
            _object = obj;
        }

        public ICommProObject Object
        {
            get
            {
                return _object;
            }
        }
    }

    public class ObjectEventArgs : ObjectBaseEventArgs
    {
        ObjectOperation _operation;

        public ObjectEventArgs(ICommProObject obj, ObjectOperation no, OperationStatus ops)
            : base(obj, ops)
        {
            _operation = no;
        }

        public ObjectOperation ObjectOperation
        {
            get
            {
                return _operation;
            }
        }
    }

    public class ObjectPropertyEventArgs : ObjectEventArgs
    {

        int _propertyId;
        int _errorCode;
        /// <summary>
        /// Starts as an empty string, but the constructor always overwrites it with the value
        /// passed, which may be null.
        /// </summary>
        string _value = string.Empty;

        /// <summary>
        /// The property id and error code are stored as plain ints, without checks or mapping.
        /// </summary>
        public ObjectPropertyEventArgs(ICommProObject obj, int propId, int errorCode, string value, ObjectOperation no, OperationStatus ops)
            : base(obj, no, ops)
        {
            
            _propertyId = propId;
            _errorCode = errorCode;
            _value = value;
        }

        public int PropertyId
        {
            get
            {
                return _propertyId;
            }
        }

        public string Value
        {
            get
            {
                return _value;
            }
        }

        public int ErrorCode
        {
            get
            {
                return _errorCode;
            }
        }

    }

}
