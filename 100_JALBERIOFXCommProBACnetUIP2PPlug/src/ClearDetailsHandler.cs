/*
 * Parameterless void callback signature, visible only within this assembly.
 */
namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin {
    internal delegate void ClearDetailsHandler();
}
