namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents a special ICharactersInfo that can be used for compiling displays data.
    /// </summary>
    public interface ICompilableCharactersInfo
    {
        /// <summary>
        /// Writes a value as hexadecimal padded to the given number of places.
        /// </summary>
        string ToHex(long value, int places);

        string ToHex(char c, int places);

        /// <summary>
        /// The TextCodeEnum value chooses the end-of-string encoding, and eos says whether to
        /// append that terminator.
        /// </summary>
        string StringToHex(string s, TextCodeEnum pos, bool eos);
    }
}
