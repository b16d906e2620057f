namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// Numeric values are set explicitly, so do not renumber them.
    /// </summary>
    public enum eLONApplicability
    {
        FunctionalBlock = 1,
        Device = 0,
        NetworkVariable = 2
    }
}
