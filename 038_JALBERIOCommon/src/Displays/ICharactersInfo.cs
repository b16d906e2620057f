namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Contains all information about what characters are supported by a display and how to handle the generic character set.
    /// </summary>
    public interface ICharactersInfo
    {
        /// <summary>
        /// Check if a character is supported by a specific display.
        /// </summary>
        /// <param name="c">The character to check</param>
        /// <returns>true if supported, false otherwise</returns>
        bool Supports( char c );

        /// <summary>
        /// Transforms the string in a new string containing only supported characters, transforming the not supported
        /// ones in a supported one. 
        /// </summary>
        /// <param name="str">The string to transform</param>
        /// <returns>The resulting string containing only supported characters</returns>
        string GetFlat( string str );
    }
}
