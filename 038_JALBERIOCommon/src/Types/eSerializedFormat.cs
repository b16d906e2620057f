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
        BuilderExport,

        // Members the callers use under these names.
        UDPArrayByteMSB = 4,
        UDPStandardByteMSB = 5,
        BER = 6,
        Raw = 7,
        Binary = 8,
    }
}
