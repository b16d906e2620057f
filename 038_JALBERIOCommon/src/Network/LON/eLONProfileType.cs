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
        COMMISSIONED = BackwardCompatibility,
        BakwardWithRoomConle = BackwardCompatibility,
        LC = FixedMap,
        FASTMAP = FastMap,
        FIXEDMAP = FixedMap,
        Dynamic = 6,
        Fixed = FastMap,
        FixedMaps = FixedMap,
        BackwardCompatility = BackwardCompatibility,
        ACTIVE = 10,
        LONMarkDevice = FastMap,
        LON = FastMap,
        MNL = FixedMap,
        MNLOnly = BackwardCompatibility,
    }
}
