namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Default is 0.
    /// </summary>
    public enum eSerializedFormat
    {
        Default,
        N2XDR,
        LonXDR,
        BuilderExport
    }
}
