namespace JALBERIO.Common.Displays.Pages
{
    /// <summary>
    /// Starts at 1, so 0 is not a valid page type; folder and page values differ for the same name.
    /// </summary>
    public enum PageTypeEnum
    {
         Home               = 1, 
         User               = 2, 
         EventSummary       = 3, 
         EventHistory       = 4, 
         PasswordEnter      = 5, 
         PasswordChange     = 6, 
         Trends             = 7, 
         TrendsConfigure    = 8, 
         Resources          = 9, 
         Modem              = 10, 
         Fax                = 11, 
         Mail               = 12,
         SMS                = 13,
         Web                = 14,
         ExceptionDays      = 15,
         OccupancyScheduler = 16,
         TimeScheduler      = 17
    }
} // End of namespace JALBERIO.Common.Displays.Pages
