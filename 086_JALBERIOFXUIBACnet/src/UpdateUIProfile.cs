namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the UpdateUIProfile event, that is raised when a user wants update the UIProfile.
    /// </summary>
    public delegate void UpdateUIProfile();
}
