namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents a characters range.
    /// </summary>
    public interface ICharacterRange
    {
        /// <summary>
        /// Gets the first character that belongs to this set. Can be defined as an xml-escaped string or as a plain character.
        /// </summary>
        string From { get; }

        /// <summary>
        /// Gets the last character that belongs to this set. Can be defined as an xml-escaped string or as a plain character.
        /// </summary>
        string To { get; }

        /// <summary>
        /// Returns a value that tells if the character <paramref name="c"/> is into the range.
        /// </summary>
        bool Contains(char c);
    }
}
