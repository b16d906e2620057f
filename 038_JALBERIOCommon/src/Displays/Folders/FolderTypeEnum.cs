namespace JALBERIO.Common.Displays.Folders
{
    /// <summary>
    /// Starts at 1; values differ from PageTypeEnum for the same name, for example the Trends
    /// folder is 5 but the Trends page is 7.
    /// </summary>
    public enum FolderTypeEnum
    {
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
