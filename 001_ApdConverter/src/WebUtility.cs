using System.Text;
using JALBERIO.Utilities.Converters;

namespace ApdConverter
{
    /// <summary>
    /// The code of a web page is kept in the apd as the hex ASCII of its characters, like the
    /// export areas.
    /// </summary>
    public static class WebUtility
    {
        private static readonly Encoding _latin1 = Encoding.GetEncoding(28591);

        /// <summary>
        /// The page text of its stored code: "3C623E" gives "&lt;b&gt;".
        /// </summary>
        public static string DecodePage(string code)
        {
            return BaseConverter.GetStringFromHexAscii(code);
        }

        /// <summary>
        /// The stored code of a page text.
        /// </summary>
        public static string EncodePage(string page)
        {
            return BaseConverter.ByteToHex(_latin1.GetBytes(page));
        }
    }
}
