namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// Kind of LON cross table a device supports.
    /// </summary>
    public enum eCrossTable
    {
        Standard,
        Extended,

        // Members the callers use under these names.
        CROSS_TABLE_LIMITED = Standard,
        CROSS_TABLE_EXTENDED = Extended,
    }
}
