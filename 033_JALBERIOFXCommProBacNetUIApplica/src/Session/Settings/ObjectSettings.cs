/*
 * Holds the object section: device polling rate, object polling rate and write priority, stored as
 * the ObjectSettings element. Update copies the three values into the engine's object parameters
 * and then raises change notifications on both the network and the object parameters. Unlike the
 * other sections, its parameterless constructor sets no defaults. So a deserialized instance keeps
 * zero for any element missing from the file.
 */
using System;
using System.Xml.Serialization;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.Network;

namespace JALBERIO.FXCommProBacNet.UI.Application.Session.Settings
{
    [Serializable]
    [XmlRoot("ObjectSettings")]
    public class ObjectSettings : GenericSettings
    {
        #region CONSTANTS
        private const int CONTROLLER_DEFAULT_POLLING_TIME = 10;
        protected const int OBJECT_DEFAULT_POLLING_TIME = 10;
        protected const int WRITE_PRIORITY = 8;
        #endregion

        #region MEMBERS
        /// <summary>
        /// Neither engine reference is serialized, because both are private fields. After
        /// deserialization both are null until Update assigns them.
        /// </summary>
        private INetworkParameters _networkParameters;
        private IObjectParameters _objectParameters;

        private int _WritePropertyPriority;
        private int _ObjectPollingRate;
        private int _DevicePollingRate;
        #endregion

        /// <summary>
        /// Shoud be Xml serializable
        /// </summary>
        public ObjectSettings()
            : base()
        {
        }

        public ObjectSettings(IEngineManager EngineManager)
            : this()
        {
            // Defaults of 10, 10 and 8 are set here, and only for instances built with an engine
            // manager.
            _networkParameters = EngineManager.NetworkManager.NetworkParams;
            _objectParameters = EngineManager.ObjectManager.Parameters;

            _DevicePollingRate = CONTROLLER_DEFAULT_POLLING_TIME;
            _ObjectPollingRate = OBJECT_DEFAULT_POLLING_TIME;
            _WritePropertyPriority = WRITE_PRIORITY;
        }

        /// <summary>
        /// Both references are fetched again because deserialized instances lack them. The network
        /// parameters are notified as well, although none of their values change here.
        /// </summary>
        public override void Update(IEngineManager EngineManager)
        {
            _networkParameters = EngineManager.NetworkManager.NetworkParams;
            _objectParameters = EngineManager.ObjectManager.Parameters;

            _objectParameters.DevicePollingRate = _DevicePollingRate;
            _objectParameters.ObjectPollingRate = _ObjectPollingRate;
            _objectParameters.WritePropertyPriority = _WritePropertyPriority;

            _networkParameters.FireParameterChanged(this);
            _objectParameters.FireParameterChanged(this);
        }

        public override object Clone()
        {
            // Besides copying, this clears the pending-reset flag on this instance.
            _resetToDef = false;
            ObjectSettings objSettings = new ObjectSettings();
            objSettings.DevicePollingRate = DevicePollingRate;
            objSettings.ObjectPollingRate = ObjectPollingRate;
            objSettings.WritePropertyPriority = WritePropertyPriority;
            return objSettings;
        }

        public override bool Equals(object obj)
        {
            // The argument must be an ObjectSettings: another type throws on the cast, and null
            // throws when its fields are read.
            ObjectSettings o = (ObjectSettings)obj;
            return (o._DevicePollingRate == _DevicePollingRate
                    && o._ObjectPollingRate == _ObjectPollingRate
                    && o._WritePropertyPriority == _WritePropertyPriority);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        #region PROPERTIES

        [XmlElement("DevicePollingRate")]
        public int DevicePollingRate
        {
            get { return _DevicePollingRate; }
            set { _DevicePollingRate = value; }
        }

        [XmlElement("ObjectPollingRate")]
        public int ObjectPollingRate
        {
            get { return _ObjectPollingRate; }
            set { _ObjectPollingRate = value; }
        }

        [XmlElement("WritePropertyPriority")]
        public int WritePropertyPriority
        {
            get { return _WritePropertyPriority; }
            set { _WritePropertyPriority = value; }
        }

        #endregion

        #region HELPER METHODS

        /// <summary>
        /// Runs when ResetToDefault is set to true. It restores the same three values that the
        /// engine-manager constructor sets.
        /// </summary>
        protected override void _ResetDefaultValues()
        {
            base._ResetDefaultValues();

            _DevicePollingRate = CONTROLLER_DEFAULT_POLLING_TIME;
            _ObjectPollingRate = OBJECT_DEFAULT_POLLING_TIME;
            _WritePropertyPriority = WRITE_PRIORITY;
        }

        #endregion
    }
}
