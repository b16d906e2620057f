using JALBERIO.FXCommProBacNet.Engine.P2P;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin {
    /// <summary>
    /// When a controller row is clicked.
    /// </summary>
    /// <param name="controllerInfo">The controller data to display in detail panel.</param>
    internal delegate void SelectedDeviceHandler(IP2PControllerInfo controllerInfo);
}
