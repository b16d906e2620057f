namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// Values 8 and 9 are the format codes that are stored with the program id.
    /// </summary>
    public enum eSPIDFormat
    {
        Standard=8,
        Development=9,

        // Members the callers use under these names.
        LonMarkCertified = 10,
        StandardDevelopmentWith7mSelfID = 11,
        Format9 = 12,
        Format8 = 13,
    }
}
