namespace JALBERIO.FX.Displays.Interfaces.Folders
{
	/// <summary>
	/// Represents the set of available informations about the composition of an IFolder 
	/// and the possible values of a FolderType on a particular display.
	/// </summary>
	public interface IFoldersInfo
	{
		/// <summary>
		/// Gets the max folders.
		/// </summary>
		/// <value>The max folders.</value>
		int MaxFolders { get; }

		/// <summary>
		/// Gets the max menu items.
		/// </summary>
		/// <value>The max menu items.</value>
		int MaxMenuItems { get; }

		/// <summary>
		/// Gets the max length of a menu name in chars.
		/// </summary>
		/// <value>The length of the max menu name.</value>
		int MaxMenuNameLength { get; }

		/// <summary>
		/// Gets the type of the folder.
		/// </summary>
		/// <param name="type">The type.</param>
		IFolderType GetFolderType(FolderTypeEnum type);
	}
}
