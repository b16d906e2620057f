namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the ShowProperties event, that is raised when show properties text button is clicked
    /// </summary>
    public delegate void ShowProperties();
}
