namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Defines serialized formats.
    /// </summary>
    public enum SerializedFormat
    {
        /// <summary>
        /// Default format (no formatting)
        /// </summary>
        Default = 0,

        /// <summary>
        /// Format for N2 point &lt;XDR&gt; (&lt;Pt&gt; or &lt;RPt&gt;).
        /// </summary>
        N2XDR,

        /// <summary>
        /// Format for LonMark point &lt;XDR&gt;.
        /// </summary>
        LonXDR,
        
        /// <summary>
        /// Format for builder export.
        /// </summary>
        BuilderExport,

        // Members the callers use under these names.
        Binary = 4,
    }
}
