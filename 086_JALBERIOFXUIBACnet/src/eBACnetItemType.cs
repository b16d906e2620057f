namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// BACnet Items Types.
    /// </summary>
    public enum eBACnetItemType
    {
        /// <summary>
        /// The FastMap callback receives one of these values to pick which kind of items to map.
        /// </summary>
        Software,
        Hardware,
        Events,
        Calendar,
        Schedule
    }
}
