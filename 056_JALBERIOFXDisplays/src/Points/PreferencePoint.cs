using System;
using JALBERIO.Utilities;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable()]
    public class PreferencePoint : InfoPoint
    {
        /// <summary>
        /// Copy constructor used for shallow copies. It reuses the source's type, its current label
        /// location, its length limits and the same data point instance.
        /// </summary>
        internal PreferencePoint(PreferencePoint point) : base(point.m_type, point.m_pointLabelLocation.CurrentLocation, point.m_maxPointLength, point.m_maxPointValueLength, point.m_dataPoint) { }

        /// <summary>
        /// Constructs a new PreferencePoint information with basic information
        /// </summary>
        /// <param name="type">Base type of the information</param>
        /// <param name="pointLabelLocation">Label Location of the information</param>
        /// <param name="maxPointLength">Maximum displayable lenght of the point name</param>
        /// <param name="maxPointValueLength">Maximum displayable length of the value point name</param>
        /// <param name="dataPoint">Data Point of the information</param>
        internal PreferencePoint(IPointType type, Location pointLabelLocation, int maxPointLength, int maxPointValueLength, IDataPoint dataPoint) : base(type, pointLabelLocation, maxPointLength, maxPointValueLength, dataPoint) { }

        #region Protected Method

        /// <summary>
        /// This function is used for updating the Labels position
        /// </summary>
        internal override Location _computeValueLabelLocation()
        {
            return base._computeValueLabelLocation();
        }
        #endregion
        #region IComparable Members
        /// <summary>
        /// Sort key is row then column, three digits each: Y 12, X 5 gives "012005", which becomes
        /// 12005. A coordinate of 1000 or more breaks the fixed width.
        /// </summary>
        internal override long GetSortKey()
        {
            string sKey;
            sKey = m_valueLabelLocation.CurrentLocation.Y.ToString("000") + m_valueLabelLocation.CurrentLocation.X.ToString("000");
            return long.Parse(sKey);
        }
        #endregion

        #region IPointTypes Members

        /// <summary>
        /// Creates a copy of this Point
        /// </summary>
        /// <param name="mode">Different modes of copy available</param>
        /// <returns>A IPoint object based on the copy mode</returns>
        internal override IPoint Copy(JALBERIO.Utilities.Cloning.eCloningMode mode)
        {
            // Every mode other than Shallow goes through Clone.
            if (mode == Utilities.Cloning.eCloningMode.Shallow)
            {
                return new PreferencePoint(this);
            }

            return (IPoint)this.Clone();
        }
        #endregion

        #region ICloneable Members

        public override object Clone()
        {
            // Clone returns null, so a non-shallow Copy returns null as well.
            return null;
        }
        #endregion
    }
}
