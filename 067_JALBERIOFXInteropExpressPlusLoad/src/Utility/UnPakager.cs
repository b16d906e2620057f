/*
 * Extracts every entry of a zip archive, read with SharpZipLib, into a destination folder. It
 * first checks that each entry's resolved path stays inside that folder, then creates directory
 * entries and streams file entries through a 128 KB buffer. Existing files are overwritten.
 */
using ICSharpCode.SharpZipLib.Zip;
using System;
using System.IO;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility
{
    class UnPakager
    {
        
            const long BUFFER_SIZE = 128 * 1024;

            /// <summary>
            /// This method uncompresses a zip archive to a specified location
            /// </summary>
            /// <param name="archiveFile">Archive to unzip</param>
            /// <param name="destinationFolder">Location to unzip to</param>
            public static 
                void Unzip(string archiveFile, string destinationFolder)
            {
                ZipFile z = new ZipFile(archiveFile);
                Stream s;
                byte[] data = new byte[BUFFER_SIZE];
                // The base is made a full path ending in a separator, so the prefix check cannot
                // accept a sibling. For example, destination "out" becomes "C:\w\out\", and
                // "C:\w\out2\a" is rejected.
                string sBaseFolder = Path.GetFullPath(String.IsNullOrEmpty(destinationFolder) ? "." : destinationFolder);
                if (!sBaseFolder.EndsWith(Path.DirectorySeparatorChar.ToString()))
                    sBaseFolder += Path.DirectorySeparatorChar;
                foreach (ZipEntry e in z)
                {
                    // With an empty destination, Path.Combine returns the entry name alone. That
                    // name resolves against the current directory, which matches the "." base.
                    string sFileName = Path.Combine(destinationFolder, e.Name);
                    // The comparison ignores case. An entry such as "..\x" or an absolute name
                    // aborts the whole extraction, and files already written stay on disk.
                    if (!Path.GetFullPath(sFileName).StartsWith(sBaseFolder, StringComparison.OrdinalIgnoreCase))
                    {
                        z.Close();
                        throw new InvalidDataException("Archive entry is outside the destination folder: " + e.Name);
                    }
                    if (e.IsDirectory) { Directory.CreateDirectory(sFileName); continue; }
                    s = z.GetInputStream(e);
                    string sPath = Path.GetDirectoryName(sFileName);
                    if (!Directory.Exists(sPath)) Directory.CreateDirectory(sPath);
                    // File.Create truncates any existing file at that path.
                    FileStream f = File.Create(sFileName);
                    int bytesRead;

                    // Copies until Read returns 0. Only bytesRead bytes are written each time,
                    // because the last chunk is usually shorter than the buffer.
                    while ((bytesRead = s.Read(data, 0, data.Length)) > 0)
                    {
                        f.Write(data, 0, bytesRead);
                    }
                    f.Close();
                    s.Close();
                }
                z.Close();
            }
        
    }
}
