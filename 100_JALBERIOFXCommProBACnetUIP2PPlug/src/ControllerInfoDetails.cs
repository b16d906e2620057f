/*
 * Exposes a P2P controller's identity fields as read-only properties grouped under "Controller
 * Parameters", so a PropertyGrid can show them. Each getter reads the wrapped IP2PControllerInfo
 * on every access, so the grid shows current values rather than a copy taken at construction.
 */
using JALBERIO.FXCommProBacNet.Engine.P2P;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Display wrapper only: nothing here writes back to the controller. controllerInfo must be
    /// non-null, or each getter throws when the grid reads it.
    /// </summary>
    public class ControllerInfoDetails
    {
        private IP2PControllerInfo _controllerInfo = null;

        public ControllerInfoDetails(IP2PControllerInfo controllerInfo)
        {
            _controllerInfo = controllerInfo;
        }

        #region Properties
        /// <summary>
        /// Device ID of the controller.
        /// </summary>
        [System.ComponentModel.Category("Controller Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public int DeviceID
        {
            get { return _controllerInfo.DeviceId; }
        }

        #region Family ID
        /// <summary>
        /// Family ID of the controller
        /// </summary>
        [System.ComponentModel.Category("Controller Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public int FamilyID
        {
            get { return _controllerInfo.FamilyID; }
        }
        #endregion FamilyID

        #region IsFX
        /// <summary>
        /// Identifies if the controller is an FX or not
        /// </summary>
        [System.ComponentModel.Category("Controller Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public string IsFX
        {
            // Returns the text from IsFx.ToString(), so the grid lists this entry as a plain
            // string property.
            get { return _controllerInfo.IsFx.ToString(); }
        }
        #endregion IsFX

        #region MAC Address
        /// <summary>
        /// MAC address of the controller
        /// </summary>
        [System.ComponentModel.Category("Controller Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public int MacAddress
        {
            get { return _controllerInfo.MacAddress; }
        }
        #endregion MAC Address

        #region Name
        /// <summary>
        /// Controller's name
        /// </summary>
        [System.ComponentModel.Category("Controller Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public string Name
        {
            get { return _controllerInfo.Name; }
        }
        #endregion Name

        #region Network
        /// <summary>
        /// Network number of the controller
        /// </summary>
        [System.ComponentModel.Category("Controller Parameters")]
        [System.ComponentModel.ReadOnly(true)]
        [System.ComponentModel.Browsable(true)]
        public int NetworkNumber
        {
            get { return _controllerInfo.NetworkNumber; }
        }
        #endregion Network

        #endregion Properties

    }// ControllerInfoDetails
} // namespace
