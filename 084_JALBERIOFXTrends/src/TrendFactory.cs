using JALBERIO.Common.Trends;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Events;

using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Trends
{
    /// <summary>
    /// Trends built from a key alone carry no item and keep unit conversion ID 0.
    /// </summary>
    public class TrendFactory : ITrendFactory
    {
        /// <summary>
        /// Creates an empty TrendContainer
        /// </summary>
        /// <returns>A trend container</returns>
        public Common.Trends.ITrendContainer CreateTrendContainer()
        {
            // Without an explicit choice, containers default to the English measurement system.
            return CreateTrendContainer(eMeasureSystem.US);
        }

        /// <summary>
        /// Creates an empty trend container
        /// </summary>
        /// <param name="MeasureSystem">The unit system to be used for this container</param>
        /// <returns>A ITrendContainer instance</returns>
        public ITrendContainer CreateTrendContainer(eMeasureSystem MeasureSystem)
        {
            ITrendContainer oContainer = new TrendsContainer();
            // Setting UnitSystem here runs over an empty list, so no trends are touched; trends
            // added later do not get the container's system automatically.
            oContainer.UnitSystem = MeasureSystem;
            return oContainer;
        }
        /// <summary>
        /// Creates trend instance with the specific item
        /// </summary>
        /// <param name="strDisplayName">Display name for this trend</param>
        /// <param name="TrendMode">Mode of trending</param>
        /// <param name="nSamplePeriod">Sample period in seconds</param>
        /// <param name="MeasureSystem">Unit system of the container</param>
        /// <param name="oTrendedItem">Trended item</param>
        /// <returns>An ITrend instance</returns>
        public ITrend CreateTrend(string strDisplayName, eTrendMode TrendMode, int nSamplePeriod, eMeasureSystem MeasureSystem, IApplicationItem oTrendedItem)
        {
            // oTrendedItem must not be null; its Key becomes the trend key.
            Trend oTrend = new Trend(strDisplayName, TrendMode, nSamplePeriod, MeasureSystem, oTrendedItem.Key);
            oTrend.TrendedItem = oTrendedItem; // we are assumming item is fully qualified (as represented in Items.Behavior object)
            // Must follow the TrendedItem assignment because the conversion ID is read from the
            // item's numeric type.
            oTrend.SetUnitConversionID(MeasureSystem);
            return oTrend;
        }

        public ITrend CreateTrend(string strDisplayName, eTrendMode TrendMode, int nSamplePeriod, eMeasureSystem MeasureSystem, string strTrendedItemKey)
        {
            // No item is attached, so calling SetUnitConversionID on this trend (for example
            // through a container's UnitSystem setter) throws until TrendedItem is set.
            Trend oTrend = new Trend(strDisplayName, TrendMode, nSamplePeriod, MeasureSystem,  strTrendedItemKey);
            return oTrend;
        }

        public ITriggerCondition CreateTrendCondition(string strItemKey, eTriggerConditionType TriggerConditionType, byte nValue)
        {
            ITriggerCondition oTriggerCondition = new TriggerCondition(strItemKey, TriggerConditionType, nValue);            
            return oTriggerCondition;
        }
    }
}
