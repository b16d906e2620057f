using System;
using JALBERIO.Utilities;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable()]
    public class SystemPoint : InfoPoint
    {
        /// <summary>
        /// Shallow copy: it shares the source's type and data point and takes the current label
        /// location and length limits.
        /// </summary>
        internal SystemPoint(SystemPoint point) : base(point.m_type, point.m_pointLabelLocation.CurrentLocation, point.m_maxPointLength, point.m_maxPointValueLength, point.m_dataPoint) { }

        /// <summary>
        /// Constructs a new SystemPoint information with basic information
        /// </summary>
        /// <param name="type">Base type of the information</param>
        /// <param name="pointLabelLocation">Label Location of the information</param>
        /// <param name="maxPointLength">Maximum displayable lenght of the point name</param>
        /// <param name="maxPointValueLength">Maximum displayable length of the value point name</param>
        /// <param name="dataPoint">Data Point of the information</param>
        internal SystemPoint(IPointType type, Location pointLabelLocation, int maxPointLength, int maxPointValueLength, IDataPoint dataPoint) : base(type, pointLabelLocation, maxPointLength, maxPointValueLength, dataPoint) { }

        #region IPoint Members

        internal override IPoint Copy(Utilities.Cloning.eCloningMode mode)
        {
            // Any mode other than Shallow goes through Clone, which returns null here.
            if (mode == Utilities.Cloning.eCloningMode.Shallow)
            {
                return new SystemPoint(this);
            }

            return (IPoint)this.Clone();
        }
        /// <summary>
        /// This function is used for updating the Labels position
        /// </summary>
        internal override Location _computeValueLabelLocation()
        {
            return base._computeValueLabelLocation();
        }
        #endregion

        #region ICloneable Members

        public override object Clone()
        {
            return null;
        }
        #endregion
    }
}
