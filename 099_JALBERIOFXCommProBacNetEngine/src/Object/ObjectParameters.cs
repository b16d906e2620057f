/*
 * Holds the tunable values for object access, with defaults set in the field initializers: confirm
 * timeout in milliseconds, retry count, write priority, and the object and device polling rates in
 * seconds. Changing a property does nothing else; holders apply new values only when
 * FireParameterChanged raises ParameterChanged to its subscribers. Clone gives a shallow copy, and
 * CopyFrom takes the five numeric values back from any IObjectParameters.
 */
#region Using Directives
using System;

using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.DesignByContract;
#endregion

using JALBERIO.FXCommProBacNet.Engine.Core;

namespace JALBERIO.FXCommProBacNet.Engine.Object {
    /// <summary>
    /// Parameters
    /// </summary>
    [Serializable]
    class ObjectParameters : IObjectParameters, IEngineParameters {

        //============================================================
        // events
        //============================================================
        public event EventHandler<EventArgs> ParameterChanged;
        public void FireParameterChanged(object sender) {
            // The handler list is read into a local first, so a subscriber removed between the
            // null test and the call cannot cause a null invocation.
            EventHandler<EventArgs> handlers = ParameterChanged;
            if (handlers != null) {
                handlers(sender, new EventArgs());
            }
        }

        //============================================================
        // private data
        //============================================================
        // default values
        private int _confirmRequestTimeout = 3000;              // msec
        private int _numberOfRetry = 3;
        /// <summary>
        /// Default comes from FXPriorityEnum._8; the accessors require the stored value to lie from
        /// 1 to 16.
        /// </summary>
        private int _writePropertyPriority = (int)FXPriorityEnum._8;
        private int _objectPollingRate = 15;     // seconds
        private int _devPollingRate = 25;    // seconds
        /// <summary>
        /// Only the four-argument constructor sets this flag; CopyFrom and the properties leave it
        /// as it is.
        /// </summary>
        private bool _enableAutoUpdateSelectedObject = true;

        //============================================================
        // constructors
        //============================================================
        public ObjectParameters() { }

        /// <summary>
        /// With this constructor the polling rates keep their defaults of 15 and 25 seconds.
        /// </summary>
        public ObjectParameters(int confirmRequestTimeout, int nofr, int priority, bool autoUpdate) {
            _confirmRequestTimeout = confirmRequestTimeout;
            _numberOfRetry = nofr;
            _writePropertyPriority = priority;
            _enableAutoUpdateSelectedObject = autoUpdate;
        }

        //============================================================
        // public methods
        //============================================================

        public int ConfirmRequestTimeout {
            set {
                _confirmRequestTimeout = value;
            }
            get {
                return _confirmRequestTimeout;
            }
        }

        public int NumberOfRetry {
            set {
                _numberOfRetry = value;
            }
            get {
                return _numberOfRetry;
            }
        }

        public int DevicePollingRate {
            set {
                _devPollingRate = value;
            }
            get {
                return _devPollingRate;
            }
        }

        public int ObjectPollingRate {
            set {
                _objectPollingRate = value;
            }
            get {
                return _objectPollingRate;
            }
        }

        public int WritePropertyPriority {
            set {
                Check.Invariant(_writePropertyPriority >= 1
                    && _writePropertyPriority <= 16);
                _writePropertyPriority = value;
            }
            get {
                // Check.Invariant requires the stored priority to lie from 1 to 16 on every read.
                Check.Invariant(_writePropertyPriority >= 1
                    && _writePropertyPriority <= 16);
                return _writePropertyPriority;
            }
        }

        // no deep copy
        public IObjectParameters Clone() {
            // MemberwiseClone copies the value fields and also the ParameterChanged delegate, so
            // the copy starts with the original's subscribers.
            return (IObjectParameters)this.MemberwiseClone();
        }

        /// <summary>
        /// Copies the five numeric values but not the auto-update flag, and raises no event.
        /// FireParameterChanged has to be called afterwards for subscribers such as ObjectManager
        /// to apply them.
        /// </summary>
        public void CopyFrom(IObjectParameters parms) {
            //============================================================
            // pre-conditions:
            //============================================================

            // No pre conditions

            //============================================================
            // body:
            //============================================================
            _confirmRequestTimeout = parms.ConfirmRequestTimeout;
            _numberOfRetry = parms.NumberOfRetry;
            _devPollingRate = parms.DevicePollingRate;
            _objectPollingRate = parms.ObjectPollingRate;
            _writePropertyPriority = parms.WritePropertyPriority;

            //============================================================
            // post-conditions:
            //============================================================

            // No post conditions

            //============================================================
            // class-invariant:
            //============================================================

            // None class invariant
        }
    }
}
