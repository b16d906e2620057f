namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// FastMap is 0 and the later members follow it in order, so reordering them changes the stored
    /// values.
    /// </summary>
    public enum eLONProfileType
    {
        FastMap=0,
        FixedMap,
        BackwardCompatibility,

        // Members the callers use under these names.
        Dynamic = 6,
        ACTIVE = 10,
    }
}
