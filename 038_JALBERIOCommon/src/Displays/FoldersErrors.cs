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
        PageWithNoPoints = 1,

        // Members the callers use under these names.
        eAtLeastOnePage = 2,
        eAtLeastOnePointPerPage = 3,
    }
}
