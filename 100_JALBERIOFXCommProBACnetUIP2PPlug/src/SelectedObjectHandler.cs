namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin {
    /// <summary>
    /// Called when an object is clicked.
    /// </summary>
    /// <param name="selectedObjectEventArgs">Data on the selected object.</param>
    internal delegate void SelectedObjectHandler(SelectedObjectEventArgs selectedObjectEventArgs);
}
