namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the FastMap event, that is raised when a user wants do a FastMap.
    /// </summary>
    public delegate void FastMap(eBACnetItemType itemType);
}
