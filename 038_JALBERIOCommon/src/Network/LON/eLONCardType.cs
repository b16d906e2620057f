namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// LON card fitted to a device; NotPresent means there is none.
    /// </summary>
    public enum eLONCardType
    {
        MasterDisplay,
        FX05,
        FX06,
        FX10,
        FX15_16,
        FXGeneric,
        NotPresent,

        // Members the callers use under these names.
        INVALID,
    }
}
