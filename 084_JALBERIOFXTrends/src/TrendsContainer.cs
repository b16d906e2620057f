/*
 * Holds a list of trends, an optional trend event and the measure system shared by the set.
 * Setting UnitSystem stores it and recomputes each listed trend's unit conversion ID. LoadTrends
 * swaps in a whole list without touching those IDs, so UnitSystem has to be set after loading for
 * the new trends to follow it.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Trends;
using JALBERIO.Common.Events;
using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Trends
{
    [Serializable]
    public class TrendsContainer : ICloneable, ITrendContainer
    {
        private ITrendEvent m_oTrendEvent;

        private IList<ITrend> m_oTrendList;

        private eMeasureSystem m_eUnitSystem;

        public TrendsContainer()
        {
            // Starts with an empty list, so Trends and the UnitSystem loop have a list to work on
            // before any LoadTrends call.
            m_oTrendList = new List<ITrend>();
        }
        
        #region PROPERTIES --------------------------
        public ITrendEvent TrendEvent
        {
            get { return m_oTrendEvent; }
        }

        public IList<ITrend> Trends
        {
            get 
            {
                return m_oTrendList; 
            }
        }
        #endregion

        public eMeasureSystem UnitSystem
        {
            get { return m_eUnitSystem; }
            set 
            { 
                m_eUnitSystem = value;                
                // Each entry is cast to Trend, and SetUnitConversionID reads its TrendedItem's
                // type, so every listed trend must be a Trend with TrendedItem set.
                foreach( Trend trend in m_oTrendList )
                {
                    trend.SetUnitConversionID(m_eUnitSystem);
                }
            }
        }

        /// <summary>
        /// Load the trends from outside
        /// </summary>
        /// <param name="trends">A collection of trends</param>
        public void LoadTrends( IList<ITrend> trends )
        {
            // The caller's list is kept as the same instance, not copied, so later changes through
            // either reference show up in both.
            m_oTrendList = trends;
        }		

        /// <summary>
        /// Load a TrendEvent
        /// </summary>
        /// <param name="oTrendEvent">An ITrendEvent instance</param>
        public void LoadTrendEvent( ITrendEvent oTrendEvent )
        {
            m_oTrendEvent = oTrendEvent;
        }

        public object Clone()
        {
            return CloningUtility.Clone<ITrendContainer>(this);
        }
    }
}
