// Stand-in for the Zeta compression library (ZetaCompressionLibrary.CompressionHelper): zip archives through System.IO.Compression.
using System.IO;
using System.IO.Compression;

namespace ZetaCompressionLibrary
{
    /// <summary>
    /// Packs a file into a zip archive held in memory and unpacks archives to files, folders or bytes.
    /// </summary>
    public static class CompressionHelper
    {
        /// <summary>
        /// Returns a zip archive holding the file under its own name.
        /// </summary>
        public static byte[] CompressFile(string fileName)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                using (ZipArchive zip = new ZipArchive(ms, ZipArchiveMode.Create, true))
                {
                    ZipArchiveEntry entry = zip.CreateEntry(Path.GetFileName(fileName));
                    using (Stream s = entry.Open())
                    {
                        byte[] content = File.ReadAllBytes(fileName);
                        s.Write(content, 0, content.Length);
                    }
                }
                return ms.ToArray();
            }
        }

        /// <summary>
        /// Writes the first file of the archive to fileName.
        /// </summary>
        public static void DecompressFile(byte[] zipped, string fileName)
        {
            File.WriteAllBytes(fileName, DecompressBytes(zipped));
        }

        /// <summary>
        /// Returns the content of the first file of the archive.
        /// </summary>
        public static byte[] DecompressBytes(byte[] zipped)
        {
            using (ZipArchive zip = new ZipArchive(new MemoryStream(zipped), ZipArchiveMode.Read))
            {
                foreach (ZipArchiveEntry entry in zip.Entries)
                {
                    if (entry.FullName.EndsWith("/"))
                        continue;
                    using (Stream s = entry.Open())
                    using (MemoryStream ms = new MemoryStream())
                    {
                        s.CopyTo(ms);
                        return ms.ToArray();
                    }
                }
            }
            throw new InvalidDataException("The archive holds no file.");
        }

        /// <summary>
        /// Unpacks every file of the archive into the folder, keeping the archive's sub-folders.
        /// </summary>
        public static void DecompressFiles(byte[] zipped, string folder)
        {
            using (ZipArchive zip = new ZipArchive(new MemoryStream(zipped), ZipArchiveMode.Read))
            {
                foreach (ZipArchiveEntry entry in zip.Entries)
                {
                    string target = Path.Combine(folder, entry.FullName.Replace('/', Path.DirectorySeparatorChar));
                    if (entry.FullName.EndsWith("/"))
                    {
                        Directory.CreateDirectory(target);
                        continue;
                    }
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    using (Stream s = entry.Open())
                    using (FileStream fs = File.Create(target))
                    {
                        s.CopyTo(fs);
                    }
                }
            }
        }
    }
}
