namespace JALBERIO.FXCommProBacNet.UI.Application
{
    /// <summary>
    /// Layout window ids of the panes docked beside the network view (see eWindowIDs).
    /// </summary>
    public enum dockType
    {
        Manager = 1
    }

    public enum eWindowPanels
    {
        Right = 2
    }
}
