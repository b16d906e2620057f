namespace JALBERIO.Utilities.Converters
{
    /// <summary>
    /// Basic-style string cuts that never throw for a string shorter than asked.
    /// </summary>
    public static class StringConverter
    {
        /// <summary>
        /// Up to length characters from the zero-based start; empty when start is past the end.
        /// </summary>
        public static string Mid(string str, int start, int length)
        {
            if (start >= str.Length)
                return "";
            if (start + length > str.Length)
                length = str.Length - start;
            return str.Substring(start, length);
        }

        /// <summary>
        /// The last length characters, or the whole string when it is shorter.
        /// </summary>
        public static string Right(string str, int length)
        {
            if (length >= str.Length)
                return str;
            return str.Substring(str.Length - length);
        }

        /// <summary>
        /// The string left-aligned in length characters: cut, or padded with spaces.
        /// </summary>
        public static string LSet(string str, int length)
        {
            if (str.Length >= length)
                return str.Substring(0, length);
            return str.PadRight(length);
        }
    }
}
