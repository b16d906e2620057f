/*
 * Opens a zip archive with SharpZipLib in the constructor and serves it until Close: FilePaths
 * lists the file entries, skipping folders, and Extract copies one entry to disk.
 */
using System.Collections;
using System.IO;

using ICSharpCode.SharpZipLib.Zip;

namespace JALBERIO.Catalogue.Packager
{
	/// <summary>
	/// A catalogue package is a zip archive; the package file stays open until Close.
	/// </summary>
	public class Unpackager : IUnpackager
	{
		private const int BUFFER_SIZE = 128 * 1024;

		private ZipFile zipFile;

		public Unpackager(string path)
		{
			zipFile = new ZipFile(path);
		}

		public string[] FilePaths
		{
			get
			{
				ArrayList paths = new ArrayList();
				foreach(ZipEntry entry in zipFile)
				{
					if(entry.IsFile)
						paths.Add(entry.Name);
				}
				return (string[])paths.ToArray(typeof(string));
			}
		}

		public void Extract(string entry, string destPath)
		{
			ZipEntry zipEntry = zipFile.GetEntry(entry);
			// Folder entries count as missing.
			if(zipEntry == null || !zipEntry.IsFile)
				throw new FileNotFoundException("The package does not contain '" + entry + "'", entry);

			string dir = Path.GetDirectoryName(destPath);
			// A destination with no folder part is written relative to the current directory.
			if(dir != null && dir.Length > 0 && !Directory.Exists(dir))
				Directory.CreateDirectory(dir);

			Stream input = zipFile.GetInputStream(zipEntry);
			// FileMode.Create overwrites an existing file.
			FileStream output = new FileStream(destPath, FileMode.Create, FileAccess.Write);
			try
			{
				// Copied in 128 KB chunks; both streams are closed even if the copy fails.
				byte[] data = new byte[BUFFER_SIZE];
				int bytesRead;
				while((bytesRead = input.Read(data, 0, data.Length)) > 0)
					output.Write(data, 0, bytesRead);
			}
			finally
			{
				output.Close();
				input.Close();
			}
		}

		public void Close()
		{
			zipFile.Close();
		}
	}
}
