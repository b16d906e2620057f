/*
 * A display point for numeric data that adds a unit-of-measure label one column to the right of
 * the value label. It keeps that label's text in step with the data point's selected
 * representation by listening to the NumericDataPoint's UoMLabelChanged and to each
 * representation's SelectionChanged. The UoMLabel getter also refreshes the text from the selected
 * representation on every read. Moving the point repositions the UoM label, and overlap checks
 * take it into account.
 */
using System;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using JALBERIO.Common.Displays.Compilers;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// The data point must be a NumericDataPoint, since the constructors and UoMLabel cast
    /// m_dataPoint to it.
    /// </summary>
    [Serializable()]
    public class NumericPoint : InfoPoint, INumericPoint
    {

        #region Fields

        /// <summary>
        /// The UoM label of this point (terget) in current UoM system partition.
        /// </summary>
        /// <remarks>
        /// Added for the AI/AV point with UOM = on/off.
        /// </remarks>       
        private ILocalizedLabel _uomLabel;

        #endregion


        #region Constructors
        /// <summary>
        /// Clones the source's UoM label, which must implement ICloneable. It then subscribes this
        /// copy to the data point's label event and to each representation's SelectionChanged.
        /// </summary>
        private NumericPoint(NumericPoint point)
            : base(point)
        {
            _uomLabel = (ILocalizedLabel)((ICloneable)point._uomLabel).Clone();
            NumericDataPoint dataPoint = (NumericDataPoint)m_dataPoint;
            INumericRepresentation nr = dataPoint.Representations.Find(rep => rep.IsSelected);
            dataPoint.UoMLabelChanged += new EventHandler(Point_UoMLabelChanged);
            foreach (INumericRepresentation item in dataPoint.Representations)
            {
                ((NumericRepresentation)item).SelectionChanged += new EventHandler(NumericRepresentation_SelectionChanged);
            }
        }

        internal NumericPoint(IPointType type, Location pointLabelLocation, int maxPointLength, 
            int maxPointValueLength, IDataPoint dataPoint)
            : base(type, pointLabelLocation, maxPointLength, maxPointValueLength, dataPoint)
        {
            // Reads PointValueLabel, so the base constructor must already have set it.
            Location UoMPointLabelLocation = _computeUoMLocation();
            NumericDataPoint nDataPoint = (NumericDataPoint)dataPoint;

            //Get UoM label or label id, if exists...
            INumericRepresentation nr = nDataPoint.Representations.Find(rep => rep.IsSelected);
            // The label text comes from the first selected representation, which must exist.
            _uomLabel = new LocalizedLabel(UoMPointLabelLocation, nr.UoMLabel); 

            nDataPoint.UoMLabelChanged += new EventHandler(Point_UoMLabelChanged);
            foreach (INumericRepresentation item in nDataPoint.Representations)
            {
                ((NumericRepresentation)item).SelectionChanged += new EventHandler(NumericRepresentation_SelectionChanged);
            }
        }
        #endregion

        #region  Private methods

        private void Point_UoMLabelChanged(object sender, EventArgs e)
        {
            ((LocalizedLabel)this._uomLabel).Value = ((DataPointEventArgs)e).Label;
        }

        private void NumericRepresentation_SelectionChanged(object sender, EventArgs e)
        {
            ((LocalizedLabel)this._uomLabel).Value = ((INumericRepresentation)sender).UoMLabel;
        }
        #endregion
        #region Properties

        public ILocalizedLabel UoMLabel
        {
            get
            {
                INumericRepresentation nr = ((NumericDataPoint)m_dataPoint).Representations.Find(rep => rep.IsSelected);
                ((LocalizedLabel)this._uomLabel).Value = nr.UoMLabel;  
                return _uomLabel;
            }
        }
        #endregion


        internal override Location _computeValueLabelLocation()
        {
            return base._computeValueLabelLocation();
        }

		private Location _computeUoMLocation()
		{
			int x;
			Location location = this.PointValueLabel.CurrentLocation;

                // Example: a value label at X 10 showing "XXX.XX" (6 characters) puts the UoM
                // label at X 17, leaving one blank column between them.
                x = location.X + this.PointValueLabel.Value.Length + 1;
            
            return new Location(x, this.PointValueLabel.CurrentLocation.Y);
        }
       
        public override object Clone()
        {
            return new NumericPoint(this);
        }


        /// <summary>
        /// The base moves the point first, so the UoM label is placed relative to the value label's
        /// new location.
        /// </summary>
        public override void MoveTo(Location location)
        {
            base.MoveTo(location);
            ((LocalizedLabel)this._uomLabel).CurrentLocation = this._computeUomLabelLocation();
        }

        internal virtual Location _computeUomLabelLocation()
        {
            int x;
            Location location = this.PointValueLabel.CurrentLocation;

            x = location.X + this.PointValueLabel.Value.Length + 1;
            
            return new Location(x, this.PointValueLabel.CurrentLocation.Y);
        }

        /// <summary>
        /// Beyond the base test, this reports overlap when this point's UoM label touches the other
        /// point's label or value label, or, for another NumericPoint, its UoM label. Reading
        /// UoMLabel refreshes the label text first, so the check uses the selected representation's
        /// label.
        /// </summary>
        internal protected override bool IsOverlapped(IPoint ip)
        {
            bool overlapped= base.IsOverlapped(ip);

            if (!overlapped)
            {
                LocalizedLabel thisUoMLabelLoc = (LocalizedLabel)this.UoMLabel;
                LocalizedLabel labelLoc = (LocalizedLabel)ip.PointLabel;
                LocalizedLabel valueLabelLoc = (LocalizedLabel)ip.PointValueLabel;

                if (thisUoMLabelLoc.IsOverlapped(labelLoc))
                    return true;

                if (thisUoMLabelLoc.IsOverlapped(valueLabelLoc))
                    return true;

                if (ip is NumericPoint)
                {
                    NumericPoint nipoint = (NumericPoint)ip;
                    LocalizedLabel ipUoMLabelLoc = (LocalizedLabel)nipoint.UoMLabel;
                    if (thisUoMLabelLoc.IsOverlapped(ipUoMLabelLoc))
                        return true;
                }
            }

            return overlapped;

        }
    }
}
