/*
 * Callback signature taking one P2P binding and returning nothing.
 */
using JALBERIO.FXCommProBacNet.Engine.P2P;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin {
    internal delegate void SelectedBindingHandler(IP2PBinding binding);
}
