/*
 * Lists scheduler kinds by numeric code, with NoScheduler as 0. The hex members run from 0x9C72
 * (40050) to 0x9C86 (40070), and the decimal members follow from 40079 to 40082.
 */
#region Using directives


#endregion

namespace JALBERIO.Common.Types
{
    public enum eSchedulerType
    {
        WeekOccupancy = 0x9C72,
        WeekOccupancyAlternate = 0x9C73,
        OnOff = 0x9C7C,
        OnOffAlternate = 0x9C7D,
        Calendar = 0x9C86,
        NoScheduler = 0x00,

        // Members the callers use under these names.
        xDate_yTime_byDay = 40079,
        xDate_yTime_bySet = 40080,
        xDate_yTime_byWeek = 40081,
        BoolSelect = 40082,
    }
}
