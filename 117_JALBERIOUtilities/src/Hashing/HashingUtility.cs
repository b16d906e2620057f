/*
 * Hashes text with the algorithm named by an eHashModes member: the UTF-8 bytes are hashed and
 * written as lower-case hex, so SHA256 gives 64 characters.
 */
using System.Security.Cryptography;
using System.Text;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.Utilities.Hashing
{
    public static class HashingUtility
    {
        /// <summary>
        /// Hash of the UTF-8 text as lower-case hex.
        /// </summary>
        public static string HexHash(string text, eHashModes mode)
        {
            using (HashAlgorithm algorithm = HashAlgorithm.Create(mode.ToString()))
            {
                return BaseConverter.ByteToHex(algorithm.ComputeHash(Encoding.UTF8.GetBytes(text))).ToLowerInvariant();
            }
        }
    }
}
