namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represent possible errors in a display application. See IDisplayApplication.CheckFoldersConsistency()
    /// </summary>
    public enum FoldersErrors
    {
        /// <summary>
        /// Passed to CheckFoldersConsistency to choose which kind of inconsistency to list.
        /// </summary>
        FolderWithNoPage,
        PageWithNoPoints
    }
}
