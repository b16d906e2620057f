// Stand-in for the password cipher of old-format (pre-4.0) display sections: no folder holds it.
using System;

namespace JALBERIO.FX.Displays
{
    internal static class Encrypter
    {
        /// <summary>
        /// The cipher is unknown, so an old-format display holding passwords cannot be read.
        /// </summary>
        internal static string DeCrypt(string value, string key)
        {
            throw new DisplayException("The passwords of old-format display applications cannot be decrypted.");
        }
    }
}
