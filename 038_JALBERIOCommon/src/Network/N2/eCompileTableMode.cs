namespace JALBERIO.Common.Network.N2
{
    /// <summary>
    /// Explicit values, with Unknown at 0xFF, set apart from NotSupported at 0.
    /// </summary>
    public enum eCompileTableMode
    {
        Unknown = 0xFF,
        NotSupported = 0x00,
        Standard =  0x01,
        Extended =  0x02,
        ExtendedOptimized = 0x03,
        Full =  0x04,

        // Members the callers use under these names.
        Disabled = 256,
    }
}
