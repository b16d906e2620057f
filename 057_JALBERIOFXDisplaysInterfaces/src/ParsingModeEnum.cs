namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents all xml parsing option.
    /// </summary>
    public enum ParsingModeEnum
    {
        /// <summary>
        /// Picks the xml format to parse; values start at 1.
        /// </summary>
        Apd = 1,
        OldApd
    }
}
