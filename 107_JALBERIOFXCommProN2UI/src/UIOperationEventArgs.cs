/*
 * Event data for UI operations. The base type carries only the operation kind, and three
 * subclasses add a device list, a point list or a Settings object as payload alongside that kind.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.UI
{
    public class UIOperationEventArgs : EventArgs
    {
        private eUIOperationType _OpType;

        public UIOperationEventArgs(eUIOperationType OperationType)
            : base()
        {
            _OpType = OperationType;
        }

        public eUIOperationType OperationType
        {
            get { return _OpType; }
        }
    }

    public class UIDeviceOperationEventArgs : UIOperationEventArgs
    {
        private List<IN2Device> _n2Devs;

        /// <summary>
        /// The device list is stored by reference; the points subclass does the same with its list.
        /// </summary>
        public UIDeviceOperationEventArgs(List<IN2Device> Devices, eUIOperationType OperationType)
            : base(OperationType)
        {
            _n2Devs = Devices;
        }

        public List<IN2Device> Devices
        {
            get { return _n2Devs; }
        }
    }

    public class UIPointOperationEventArgs : UIOperationEventArgs
    {
        private List<ICommProN2Point> _n2Points;

        public UIPointOperationEventArgs(List<ICommProN2Point> Points, eUIOperationType OperationType)
            : base(OperationType)
        {
            _n2Points = Points;
        }

        public List<ICommProN2Point> Points
        {
            get { return _n2Points; }
        }
    }

    /// <summary>
    /// UISessionManager passes its own current Settings instance here, not a copy, so a handler
    /// that changes it changes the session's settings.
    /// </summary>
    public class UISettingsOperationEventArgs : UIOperationEventArgs
    {
        private Settings _settings;
        public UISettingsOperationEventArgs(Settings settings, eUIOperationType OperationType)
            : base(OperationType)
        {
            _settings = settings;
        }

        public Settings Settings
        {
            get { return _settings; }
        }
    }
}
