/*
 * Creates trend containers, trends and trigger conditions. The two CreateTrend overloads differ
 * only in how they name the trended item: as an object or as a key string.
 */
using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Trends
{
    [Factory]
    public interface ITrendFactory
    {
        ITrendContainer CreateTrendContainer();

        ITrendContainer CreateTrendContainer(eMeasureSystem MeasureSystem);

        ITrend CreateTrend(string strDisplayName, eTrendMode TrendMode, int nSamplePeriod, eMeasureSystem MeasureSystem,
            IApplicationItem oTrendedItem);

        ITrend CreateTrend(string strDisplayName, eTrendMode TrendMode, int nSamplePeriod, eMeasureSystem MeasureSystem,
            string strTrendedItemKey);

        /// <summary>
        /// The condition value is passed as a byte, which limits it to 0 to 255.
        /// </summary>
        ITriggerCondition CreateTrendCondition(string strItemKey, eTriggerConditionType TriggerConditionType, byte nValue);
    }
}
