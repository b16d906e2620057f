namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// Explicit values 0, 5 and 6 are kept, so new members must not reuse them.
    /// </summary>
    public enum eLONScopeCP
    {
        Standard,
        UserUsage=5,
        UserSPID=6
    }
}
