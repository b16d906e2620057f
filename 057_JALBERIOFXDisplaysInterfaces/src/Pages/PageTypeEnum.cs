/*
 * Page types, numbered 1 to 17, used as IPageType.Id and passed to IPagesInfo.GetPageType to get
 * the settings for that type.
 */
namespace JALBERIO.FX.Displays.Interfaces.Pages
{
    /// <summary>
    /// Enumerates all the possible types of IFolder.
    /// </summary>
    public enum PageTypeEnum
    {
        Home = 1,
        User = 2,
        EventSummary = 3,
        EventHistory = 4,
        PasswordEnter = 5,
        PasswordChange = 6,
        Trends = 7,
        TrendsConfigure = 8,
        Resources = 9,
        Modem = 10,
        Fax = 11,
        Mail = 12,
        SMS = 13,
        Web = 14,
        ExceptionDays = 15,
        OccupancyScheduler = 16,
        TimeScheduler = 17
    }
}
