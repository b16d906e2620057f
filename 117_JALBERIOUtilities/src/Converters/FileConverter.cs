/*
 * Reads a whole file into a byte array in one call.
 */
using System.IO;

namespace JALBERIO.Utilities.Converters
{
    public static class FileConverter
    {
        public static byte[] FileToByte(string path)
        {
            return File.ReadAllBytes(path);
        }
    }
}
