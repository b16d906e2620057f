namespace JALBERIO.FX.Displays.Interfaces.Folders
{
    /// <summary>
    /// Enumerates all the possible types of IFolder.
    /// </summary>
    public enum FolderTypeEnum
    {
        /// <summary>
        /// Numeric values start at 1 and are kept fixed, because stored applications refer to
        /// folder types by this number.
        /// </summary>
        Home = 1,
        User = 2,
        Password = 3,
        Events = 4,
        Trends = 5,
        Schedulers = 6,
        Resources = 7,
        Modem = 8,
        Fax = 9,
        Mail = 10,
        SMS = 11,
        Web = 12,
        TrendConfigure = 13,
        TrendValues = 14
    }
}
