/*
 * Filters text and hex-encodes it for a display, using a set of character ranges and a table of
 * per-character override codes. GetFlat drops each character that no range accepts and can cut the
 * result to a length, and GetDisplayText applies that cut using the display's MaxStringLength.
 * ToHex(char) first looks a character up in the override table by its four-digit code, and
 * StringToHex joins those codes for a whole string, optionally ending with a zero terminator. The
 * internal constructor sets all state, and no shown member changes it afterwards.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Utilities.Collections.Generics;
using System.Text;

namespace JALBERIO.FX.Displays
{
    [Serializable]
    public class CharactersInfo : ICharactersInfo, ICompilableCharactersInfo
    {
        public const string CHARACTERSINFO_NODE = "CharactersInfo";
        public const string A_CHARACTERSINFO_ENCODING = "Encoding";
        public const string CHARACTERRANGE_NODE = "CharacterRanges/CharacterRange";
        public const string A_CHARACTERRANGE_RANGE = "Range";
        public const string ENCODING_NODE = "SpecialEncodings/Encoding";
        public const string A_ENCODING_UNICODE = "Unicode";
        public const string A_ENCODING_FirmwareCode = "FWCode";

        #region Instance Fields

        private string _encoding;
        private ObservableSet<ICharacterRange> _charRanges;
        /// <summary>
        /// Override codes keyed by a character's four-digit uppercase hex code, such as "00E9";
        /// each value is hex text that replaces the computed code.
        /// </summary>
        private Dictionary<string, string> _specialEncodings;

        #endregion

        #region Constructors

        internal CharactersInfo(string encoding, ObservableSet<ICharacterRange> ranges, Dictionary<string, string> specialEncodings)
        {
            _encoding = encoding;
            _charRanges = ranges;
            _specialEncodings = specialEncodings;
        }

        #endregion

        #region ICharactersInfo Members

        /// <summary>
        /// Linear scan that stops at the first matching range; with no ranges, no character is
        /// supported.
        /// </summary>
        public bool Supports(char c)
        {
            foreach (ICharacterRange range in _charRanges)
            {
                if (range.Contains(c)) return true;
            }
            return false;
        }

        /// <summary>
        /// Kept characters stay in their original order, so an empty range set yields an empty
        /// string.
        /// </summary>
        public string GetFlat(string str)
        {
            char[] charBuf = str.ToCharArray();
            StringBuilder newBuf = new StringBuilder();
            for (int i = 0; i < charBuf.Length; i++)
            {
                if (Supports(charBuf[i]))
                {
                    newBuf.Append(charBuf[i]);
                }
            }
            return newBuf.ToString();
        }

        /// <summary>
        /// Filtering runs before truncation, so len counts only the characters that were kept.
        /// </summary>
        public string GetFlat(string str, int len)
        {
            string newStr = GetFlat(str);
            if (newStr.Length > len) newStr = newStr.Substring(0, len);
            return newStr;
        }

        public string GetDisplayText(IDisplay display, string text)
        {
            return GetFlat(text, display.MaxStringLength);
        }

        public string ToHex(long value, int places)
        {
            // Example: value 0x1A3 with places 2 gives "1A3", which is longer than 2, so only the
            // low digits "A3" are kept; with places 4 it pads to "01A3".
            string s = value.ToString("X");
            if (s.Length <= places) 
                s = value.ToString("X" + places);
            else 
                s = s.Substring(s.Length - places);

            return s;
        }

        public string ToHex(char c, int places)
        {
            int intc = (int)c;
            string hexString = ToHex(intc, 4);
            string specVal = "";
            // On a miss, TryGetValue sets specVal to null, which falls through to the plain hex
            // code.
            _specialEncodings.TryGetValue(hexString, out specVal);
            if (specVal == null || specVal.Equals(""))
                return ToHex(intc, places);
            else
            {
                // Short overrides are zero-padded and long ones keep only their last places
                // digits, so override "5" with places 2 becomes "05".
                specVal = specVal.PadLeft(places, '0');
                return specVal.Substring((specVal.Length - places));
            }
        }

        public string StringToHex(string s, TextCodeEnum pos, bool eos)
        {
            char[] charBuf = s.ToCharArray();
            StringBuilder buf = new StringBuilder();
            for (int i = 0; i < charBuf.Length; i++)
            {
                char ch = charBuf[i];
                // The enum's numeric value is used directly as the digit width for each character.
                buf.Append(ToHex(ch, (int)pos));
            }
            // The int literal binds to the long overload, so the terminator is places zeros and is
            // never looked up in the override table.
            if (eos) buf.Append(ToHex(0, (int)pos));

            return buf.ToString();
        }

        #endregion
    }
}
