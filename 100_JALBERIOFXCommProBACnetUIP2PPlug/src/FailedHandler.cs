namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Called when the plugin fails to start.
    /// </summary>
    /// <param name="sender">The object which sent the failed message.</param>
    /// <param name="reason">The reason message.</param>
    internal delegate void FailedHandler(object sender, object reason);
}
