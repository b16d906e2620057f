namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Possible cosistency error detected on folders
    /// </summary>
    public enum FoldersErrors
    {
        /// <summary>
        /// The application contains a folder that does not have a page
        /// </summary>
        FolderWithNoPage = 0,

        /// <summary>
        /// The application contains a page that is empty (does not have a point)
        /// </summary>
        PageWithNoPoints = 1
    }
}
