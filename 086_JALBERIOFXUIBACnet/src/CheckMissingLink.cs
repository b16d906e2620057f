namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the CheckMissingLink event, that is raised after creating an event or after removing a BACnetObject, this event checks if exist an event without links of input. 
    /// </summary>
    public delegate bool CheckMissingLink();
}
