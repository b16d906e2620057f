namespace JALBERIO.Common.Application.Display
{
    /// <summary>
    /// Starts at 1, so the default value 0 is not a member.
    /// </summary>
    public enum ParsingModeEnum
    {
        Apd = 1,
        OldApd,

        // Members the callers use under these names.
        NEW = 3,
        OLD = 4,
    }
}
