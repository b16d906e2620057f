namespace JALBERIO.Catalogue.Packager
{
	/// <summary>
	/// Reads the entries of a catalogue package.
	/// </summary>
	public interface IUnpackager
	{
		/// <summary>
		/// The names of the files the package holds, with '/' between folders (for example
		/// "Skin/Blue.skc"); folder entries are not listed.
		/// </summary>
		string[] FilePaths {get;}

		/// <summary>
		/// Writes one entry to destPath, creating its folder; throws FileNotFoundException when
		/// the package has no such file.
		/// </summary>
		void Extract(string entry, string destPath);

		void Close();
	}
}
