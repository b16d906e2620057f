namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents the end-of-string character encoding.
    /// </summary>
    public enum TextCodeEnum
    {
        /// <summary>
        /// Each value is a byte count: none, 2 for Ascii, 4 for Unicode.
        /// </summary>
        None    = 0,
        Ascii   = 2,
        Unicode = 4
    }
}
