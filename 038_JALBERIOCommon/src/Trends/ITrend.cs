/*
 * Describes one trend: the trended item, its key, sample period and mode, and its start and stop
 * conditions.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Trends
{
    public interface ITrend
    { 
        #region Properties
        string DisplayName { get; set;}
        string Key {get; set;}

        IApplicationItem TrendedItem {get; set;}
        int SamplePeriod {get; set;}
        eTrendMode Mode {get; set;}

        ITriggerCondition StartCondition {get; set;}
        ITriggerCondition StopCondition {get; set;}

        byte UnitConversionID { get; }
        #endregion

        #region Methods..

        /// <summary>
        /// UnitConversionID has no setter. This method is the declared way to set it from a measure
        /// system.
        /// </summary>
        void SetUnitConversionID(eMeasureSystem MeasureSystem);
        #endregion


    }
}
