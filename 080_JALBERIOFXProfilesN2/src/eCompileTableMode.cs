namespace JALBERIO.FX.Profiles.N2
{
    /// <summary>
    /// Defines the different compile table modes
    /// </summary>
    public enum eCompileTableMode
    {
        /// <summary>
        /// The first member has the default value 0, so an uninitialized mode reads as not
        /// supported.
        /// </summary>
        NotSupported,
        Standard,
        Extended,
        ExtendedOptimized,
        Full
    }
}
