namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Represents the range of a set of characters.
    /// </summary>
    public interface ICharacterRange
    {
        /// <summary>
        /// Gets character range lower bound 
        /// </summary>
        string From
        {
            get;
        }

        /// <summary>
        /// Gets character range upper bound 
        /// </summary>
        string To
        {
            get;
        }

        /// <summary>
        /// Check if a character belongs to a section of the character set table.
        /// For example if I want to known if the character 'A' belongs to first 
        /// quadrant of ASCII char set I can check it calling this method.
        /// </summary>
        /// <param name="c">The character to check</param>
        /// <returns>true if the character belongs, false otherwise</returns>
        bool Contains( char c );
    }
}
