/*
 * Event argument types raised for device operations, skin actions, service progress and
 * serialization. The operation branch builds on OperationEventArgs, which carries the procedure
 * type. Its subclasses add a status object, an uploaded file type, a value, device identifiers,
 * the subnet device list, or the address of an attached or detached device. Each class stores its
 * constructor arguments and exposes them through read-only properties, except ProgressValue, which
 * can be set.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client
{
    public class OperationEventArgs : EventArgs
    {
        private ProcedureType _procType;

        public OperationEventArgs(ProcedureType OperationType)
        {
            _procType = OperationType;
        }

        public ProcedureType OperationType
        {
            get
            {
                return _procType;
            }
        }
    }

    public class OperationStatusEventArgs : OperationEventArgs
    {
        /// <summary>
        /// Typed as object, so a handler must use the operation type to know what to cast it to.
        /// </summary>
        private Object _status;

        public OperationStatusEventArgs(ProcedureType OperationType,Object OperationStatus) : base(OperationType)
        {
            _status = OperationStatus;
        }

        public Object OperationStatus
        {
            get
            {
                return _status;
            }
        }
    }

    public class UploadOperationEventArgs : OperationStatusEventArgs
    {
        private eJalberioFileTypeID _FileID;

        /// <summary>
        /// Adds the file type identifier to the status, so one event tells which file an upload
        /// concerned.
        /// </summary>
        public UploadOperationEventArgs(ProcedureType OperationType, Object OperationStatus, eJalberioFileTypeID FileID) : base(OperationType, OperationStatus)
        {
            _FileID = FileID;
        }

        public eJalberioFileTypeID FileID
        {
            get
            {
                return _FileID;
            }
        }

    }

    public class OperationStatusAndValueEventArgs : OperationStatusEventArgs
    {
        private Common.Types.IValue _value;

        public OperationStatusAndValueEventArgs(ProcedureType OperationType, Object OperationStatus, Common.Types.IValue OperationValue) : base(OperationType,OperationStatus)
        {
            _value = OperationValue;
        }

        public Common.Types.IValue OperationValue
        {
            get
            {
                return _value;
            }
        }
    }

    /// <summary>
    /// Carries application and profile identifier strings, a 16-bit customer ID and file system
    /// information, all stored as passed with no null check.
    /// </summary>
    public class OperationIDsEventArgs : OperationEventArgs
    {
        private string _ApplicationID;
        private string _ProfileID;
        private ushort _CustomerID;
        private IJalberioFileSystemInfo _JalberioFileSystem;

        public OperationIDsEventArgs(ProcedureType OperationType, string ApplicationID, string ProfileID, ushort CustomerID ,IJalberioFileSystemInfo FileSystem) : base(OperationType)
        {
            _ApplicationID = ApplicationID;
            _ProfileID     = ProfileID;
            _JalberioFileSystem = FileSystem;
            _CustomerID    = CustomerID;
        }

        public string ApplicationID
        {
            get
            {
                return _ApplicationID;
            }
        }

        public string ProfileID
        {
            get
            {
                return _ProfileID;
            }
        }

        public ushort CustomerID
        {
            get
            {
                return _CustomerID;
            }
        }

        public IJalberioFileSystemInfo FileSystem
        {
            get
            {
                return _JalberioFileSystem;
            }
        }
    }

    public class OperationOpenSubNetProcedureEventArgs : OperationEventArgs
    {
         /// <summary>
         /// Stores the caller's list itself, so later changes to that list are visible through this
         /// argument.
         /// </summary>
         private List<IPassthruDeviceInfo>  _SubNetDeviceTab;

         public OperationOpenSubNetProcedureEventArgs(ProcedureType OperationType,List<IPassthruDeviceInfo> SubNetDeviceTab) : base(OperationType)
        {
            _SubNetDeviceTab =SubNetDeviceTab;
        }

         public List<IPassthruDeviceInfo> SubNetDeviceTab
        {
            get
            {
                return _SubNetDeviceTab;
            }
        }
    }

    public class OperationAttachDetachDeviceEventArgs : OperationEventArgs
    {
        private byte _ProcessedDeviceAddress;

        public OperationAttachDetachDeviceEventArgs(ProcedureType OperationType, byte ProcessedDeviceAddress)
            : base(OperationType)
        {
            _ProcessedDeviceAddress = ProcessedDeviceAddress;
        }

        /// <summary>
        /// The address is stored as a byte and converted to a decimal string on every read; for
        /// example, address 0x1F is returned as "31".
        /// </summary>
        public string ProcessedDeviceAddress
        {
            get
            {
                return _ProcessedDeviceAddress.ToString();
            }
        }
    }

    public class SkinActionEventArgs : EventArgs
    {
        protected SkinAction _action;
        protected List<ICommProN2Point> _points;

        /// <summary>
        /// The single point is wrapped in a new list, so Points starts with exactly one entry.
        /// Because the list is returned directly, handlers can add more.
        /// </summary>
        public SkinActionEventArgs(SkinAction Action, ICommProN2Point Point)
        {
            _points = new List<ICommProN2Point>();
            _points.Add(Point);
            _action = Action;
        }

        public SkinAction SkinAction
        {
            get
            {
                return _action;
            }
        }

        public List<ICommProN2Point> Points
        {
            get
            {
                return _points;
            }
        }
    }

    /// <summary>
    /// Adds a value to a skin action on one point; the base constructor still builds the
    /// single-point list.
    /// </summary>
    public class SkinActionWithValueEventArgs : SkinActionEventArgs
    {
        private Common.Types.IValue _value;

        public SkinActionWithValueEventArgs(SkinAction Action, ICommProN2Point Point, Common.Types.IValue Value)
            : base(Action, Point)
        {
            _value = Value;
        }

        public Common.Types.IValue Value
        {
            get
            {
                return _value;
            }
        }
    }

    /// <summary>
    /// Marked serializable, unlike the other argument types here.
    /// </summary>
    [Serializable]
    public class ServiceProgressEventArgs : EventArgs
    {
        private int _progressValue;
        /// <summary>
        /// The constructor always overwrites this initializer, so eNoState appears only when it is
        /// passed in.
        /// </summary>
        private ProcedureProgressState _serviceProgressState = ProcedureProgressState.eNoState;

        public ServiceProgressEventArgs(ProcedureProgressState progressState, int val)
        {
            _progressValue = val;
            _serviceProgressState = progressState;
        }


        public int ProgressValue
        {
            get { return _progressValue; }
            // The only setter among these types, so the sender or a handler can update the value
            // on an existing instance.
            set { _progressValue = value; }
        }

        public ProcedureProgressState ServiceProgressState
        {
            get { return _serviceProgressState; }
        }
    }

    /// <summary>
    /// Pairs the serialization mode with its outcome status, both fixed at construction.
    /// </summary>
    public class SerializeEventArgs : EventArgs
    {
        private SerializeMode _operation;
        private SerializeOperationStatus _operationStatus;
        public SerializeEventArgs(SerializeMode no, SerializeOperationStatus ops)
        {
            _operation = no;
            _operationStatus = ops;
        }
        public SerializeMode SerializeOperation
        {
            get { return _operation; }
        }
        public SerializeOperationStatus SerializeOperationStatus
        {
            get { return _operationStatus; }
        }
    }
}
