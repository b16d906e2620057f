using System;

using JALBERIO.Common.Trends;
using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using JALBERIO.Common.Events;

using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Trends
{
    #region TREND
    /// <summary>
    /// Serializable so CloningUtility can deep-copy the trend; every field must stay serializable
    /// or Clone fails, which is why the trended item goes through a wrapper.
    /// </summary>
    [Serializable]
    public class Trend : ICloneable, ITrend
    {
        private String m_DisplayName;
        private String m_strItemKey;
        private eTrendMode m_eTrendMode;
        private int m_nSamplePeriod;
        private byte m_nUnitConvID;
        private ITriggerCondition m_StartCondition;
        private ITriggerCondition m_StopCondition;

        /// <summary>
        /// Represents the item to be trended, stored in a wrapper as a workaround for the inconsitencies in the cloning API
        /// why are we not just cloning the item? - for the simple reason that the API does not guarantee deep cloning 
        /// of arbitrary interfaces/classes, if we try to clone IApplicationItem it might not work if the implementing class has elements which
        /// are not serializable
        /// </summary>
        private readonly CloneByRefWrapper<IApplicationItem> m_oAppItemWrapper = new CloneByRefWrapper<IApplicationItem>();


        #region Constructors ----------------------------------------------

        /// <summary>
        /// MeasureSystem is not stored here; the unit conversion ID stays 0 until
        /// SetUnitConversionID is called.
        /// </summary>
        public Trend(String displayName, eTrendMode trendMode, int samplePeriod, eMeasureSystem MeasureSystem, String strItemKey)
        {
            m_DisplayName = displayName;
            m_eTrendMode = trendMode;
            m_nSamplePeriod = samplePeriod;
            m_strItemKey = strItemKey;				
        }

        public Trend(String displayName, eTrendMode trendMode, int samplePeriod)
            : this(displayName, trendMode, samplePeriod, eMeasureSystem.SI, null)
        {
        }
        #endregion Constructors ends ---------------------------------------

        #region PROPERTIES ------------------------------------------------

        public byte UnitConversionID
        {
            get { return m_nUnitConvID; }
        }

        public String DisplayName
        {
            get { return m_DisplayName; }
            set { m_DisplayName = value; }
        }

        public Int32 SamplePeriod
        {
            get { return m_nSamplePeriod; }
            set { m_nSamplePeriod = value; }
        }

        public String Key
        {
            get { return m_strItemKey; }
            set { m_strItemKey = value; }
        }

        public ITriggerCondition StartCondition
        {
            get { return m_StartCondition; }
            set { m_StartCondition = value; }
        }

        public ITriggerCondition StopCondition
        {
            get { return m_StopCondition; }
            set { m_StopCondition = value; }
        }

        public eTrendMode Mode
        {
            get { return m_eTrendMode; }
            set { m_eTrendMode = value; }
        }

        /// <summary>
        /// Gets/sets the trended item. Provided to support use cases where items might not me available as arbitrary items in the trend
        /// browser
        /// </summary>
        public IApplicationItem TrendedItem
        {
            get { return m_oAppItemWrapper.Object; }
            set { m_oAppItemWrapper.Object = value; }
        }
        #endregion PROPERTIES ENDS ---------------------------------------

        /// <summary>
        /// Requires TrendedItem to be set first, otherwise the wrapped object is null and this
        /// throws. Non-numeric types get 0.
        /// </summary>
        public void SetUnitConversionID(eMeasureSystem MeasureSystem)
        {
            INumericType oNumericType = this.m_oAppItemWrapper.Object.Type as INumericType;
            if (oNumericType != null)
            {
                // Convert.ToByte throws OverflowException if the unit ID is outside 0 to 255.
                m_nUnitConvID = Convert.ToByte(oNumericType.UnitsOfMeasures[MeasureSystem].UnitID);
            }
            else
            {
                m_nUnitConvID = 0;
            }
        }

        /// <summary>
        /// Sets the unit conversion ID worked out by the caller (decimal text, 0 to 255).
        /// </summary>
        public void SetUnitConvID(string unitConvID)
        {
            m_nUnitConvID = Convert.ToByte(unitConvID);
        }
        #region OBJECT TYPE METHODS
        /// <summary>
        /// The copy shares the trended item by reference, since the wrapper does not deep-clone it.
        /// </summary>
        public object Clone()
        {
            return CloningUtility.Clone<ITrend>(this);
        }
        #endregion OBJECT TYPE METHODS ENDS
    }
    #endregion TREND ENDS
}
