/*
 * Represents an inclusive range of character codes read from two hexadecimal strings, keeping the
 * text for From and To and the parsed codes for Contains.
 */
using System;

using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.Buttons
{
    [Serializable]
    public class CharacterRange : ICharacterRange
    {
        // From and to 
        String _from;
        String _to;
        // Codes
        int _start;
        int _end;


        /// <summary>
        /// ICharacterRange
        /// </summary>
        /// <param name="str1"></param>
        /// <param name="str2"></param>
        internal CharacterRange(String str1, String str2)
        {
            _from = str1;
            _to = str2;

            // Parsing happens once here; the strings take no 0x prefix, and text that is not hex
            // makes the constructor throw, e.g. "41" gives 65.
            _start = Int32.Parse(_from, System.Globalization.NumberStyles.HexNumber);
            _end = Int32.Parse(_to, System.Globalization.NumberStyles.HexNumber);
        }

        /// <summary>
        /// From
        /// </summary>
        /// <returns></returns>
        public String From
        {
            get
            {
                return _from;
            }
        }

        /// <summary>
        /// To
        /// </summary>
        /// <returns></returns>
        public String To
        {
            get
            {
                return _to;
            }
        }

        /// <summary>
        /// Contains
        /// </summary>
        /// <param name="c"></param>
        /// <returns></returns>
        public bool Contains(Char c)
        {
            int code = (int)c;

            // Both ends count: for "41" to "5A", 'A' (65) and 'Z' (90) match; if start exceeds end
            // nothing matches.
            return ((code >= _start) && (code <= _end));
        }
    }
}
