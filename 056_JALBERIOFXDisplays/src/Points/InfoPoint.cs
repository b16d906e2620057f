/*
 * A point placed on the display: it pairs a data point with two positioned labels, the point name
 * and its value, on one row with the value after the name. It subscribes to the data point's
 * label, value and replacement events: a label change may push the value label right and raises
 * PointChanged, a value change refreshes the value label text, and a replacement is relayed as
 * PointReplaced. The label getters also pull fresh text from the data point on every read.
 * GetSortKey and IsOverlapped support finding points whose labels collide on the display.
 */
using System;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class InfoPoint
        : IPoint, JALBERIO.Common.Displays.IActivableItem, IDisplayCompilableItem
    {
        /// <summary>
        /// Raised with this point as the argument when the underlying data point is replaced.
        /// </summary>
        public event EventHandler<NotifyCollectionEventArgs> PointReplaced;
        /// <summary>
        /// Raised after the name label text changes and any resulting move is done.
        /// </summary>
        public event EventHandler<NotifyCollectionEventArgs> PointChanged;

        protected ILocalizedLabel m_pointLabelLocation; //Location of the Point Label
        protected ILocalizedLabel m_valueLabelLocation; //Location of the Point Label value

        protected Boolean m_isActive = true;            //Activation indicator

        protected IDataPoint m_dataPoint;               //Referenced data point
        protected IPointType m_type;                    //Point type
        /// <summary>
        /// Exposed as Index; the copy constructor does not copy it, so a clone starts at 0.
        /// </summary>
        protected Int32 m_dpOffset;                     //Data Point Index position (in the Display Object)

        /// <summary>
        /// Caps how many name characters count when placing the value label.
        /// </summary>
        protected Int32 m_maxPointLength;               //Maximum Point name length
        protected Int32 m_maxPointValueLength;          //Maximum Point value length

        #region Constructors
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="point">The point to copy</param>
        internal InfoPoint(InfoPoint point)
        {
            this.m_type = point.m_type;
            // The data point is cloned and handlers go on the clone, so the copy reacts only to
            // its own data point; m_isActive and m_dpOffset keep their defaults rather than the
            // source's values.
            this.m_dataPoint = (IDataPoint)((ICloneable)point.m_dataPoint).Clone();
            ((DataPoint)this.m_dataPoint).PointLabelChanged += new EventHandler(Point_LabelChanged);
            ((DataPoint)this.m_dataPoint).DataPointReplaced += new EventHandler(Point_Replaced);
            ((DataPoint)this.m_dataPoint).PointValueChanged += new EventHandler(Point_ValueChanged);

            // Both labels must implement ICloneable.
            this.m_pointLabelLocation = (ILocalizedLabel)((ICloneable)point.m_pointLabelLocation).Clone();
            this.m_valueLabelLocation = (ILocalizedLabel)((ICloneable)point.m_valueLabelLocation).Clone();
            this.m_maxPointLength = point.m_maxPointLength;
            this.m_maxPointValueLength = point.m_maxPointValueLength;
        }

        internal InfoPoint(IPointType type, Location pointLabelLocation, Int32 maxPointLength, Int32 maxPointValueLength, IDataPoint dataPoint)
        {
            this.m_type = type;
            // Max lengths and the name label must be set before _computeValueLabelLocation runs,
            // since it reads both.
            this.m_maxPointLength = maxPointLength;
            this.m_maxPointValueLength = maxPointValueLength;

            this.m_pointLabelLocation = new LocalizedLabel(pointLabelLocation, dataPoint.PointLabel);
            Location valueLabelLoc = this._computeValueLabelLocation();
            this.m_valueLabelLocation = new LocalizedLabel(valueLabelLoc, dataPoint.PointValueLabel);

            // dataPoint must be a DataPoint, or the casts for the event subscriptions throw.
            this.m_dataPoint = dataPoint;
            ((DataPoint)this.m_dataPoint).PointLabelChanged         += new EventHandler(Point_LabelChanged);
            ((DataPoint)this.m_dataPoint).DataPointReplaced         += new EventHandler(Point_Replaced);
            ((DataPoint)this.m_dataPoint).PointValueChanged         += new EventHandler(Point_ValueChanged);
        }

        private void Point_LabelChanged(object sender, EventArgs e)
        {
            // The event args must be DataPointEventArgs carrying the new label.
            String newLabel = (((DataPointEventArgs)e).Label);

            ((LocalizedLabel)this.m_pointLabelLocation).Value = newLabel;
            // End column of the new label. Example: name at X=10, value label at X=15; a new
            // 11-character label ends at 21, at or past 15, so MoveTo recomputes the value label
            // to X=22. A shorter label leaves the value label where it is.
            Int32 separatorStartPos = newLabel.Length + this.m_pointLabelLocation.CurrentLocation.X;

            if (separatorStartPos >= this.m_valueLabelLocation.CurrentLocation.X){
                MoveTo(this.m_pointLabelLocation.CurrentLocation);
            }

            if (this.PointChanged != null)
            {
                this.PointChanged(this, new NotifyCollectionEventArgs(this));
            }
        }

        /// <summary>
        /// sender must be the DataPoint whose value changed.
        /// </summary>
        private void Point_ValueChanged(object sender, EventArgs e)
        {
            ((LocalizedLabel)this.m_valueLabelLocation).Value = ((DataPoint)sender).PointValueLabel;
        }
        #endregion

        #region ICloneable Members
        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        public virtual Object Clone()
        {
            return new InfoPoint(this);
        }
        #endregion

        #region methods

        /// <summary>
        /// Relays the data point's replacement to listeners of this point.
        /// </summary>
        internal void Point_Replaced(object sender, EventArgs e)
        {
            if (this.PointReplaced != null)
            {
                this.PointReplaced(this, new NotifyCollectionEventArgs(this));
            }
        }
        #endregion

        #region IPoint Members

        public IPointType Type
        {
            get { return m_type; }
        }

        public ILocalizedLabel PointLabel
        {
            // Refreshes the label text from the data point on every read, so callers see the
            // current name.
            get
            {
                ((LocalizedLabel)this.m_pointLabelLocation).Value = m_dataPoint.PointLabel;
                return this.m_pointLabelLocation;
            }
        }

        public ILocalizedLabel PointValueLabel
        {
            get
            {
                ((LocalizedLabel)this.m_valueLabelLocation).Value = this.m_dataPoint.PointValueLabel;
                return this.m_valueLabelLocation;
            }
        }

        public IDataPoint DataPoint
        {
            get
            {
                return this.m_dataPoint;
            }
            set
            {
                // Assigns without attaching event handlers, unlike ReplaceDataPoint.
                this.m_dataPoint = value;
            }
        }
        #endregion

        #region IMovableItem Members

        /// <summary>
        /// Moves the point to the specified location on the display area.
        /// </summary>
        /// <param name="location">Target position</param>
        public virtual void MoveTo(Location location)
        {      
            ((LocalizedLabel)this.m_pointLabelLocation).CurrentLocation = location;
            // The value label is recomputed from the moved name label, so both stay on one row
            // with the value after the name.
            Location valueLabelLoc = this._computeValueLabelLocation();      
            ((LocalizedLabel)this.m_valueLabelLocation).CurrentLocation = valueLabelLoc;
        }
        #endregion

        #region IActivableItem Members

        public Boolean IsActive
        {
            get { return this.m_isActive; }
            set { this.m_isActive = value; }
        }

        #endregion

        #region IDisplayCompilableItem Members

        public Int32 Index
        {
            get { return m_dpOffset; }
            set { m_dpOffset = value; }
        }
        #endregion

        #region methods

        /// <summary>
        /// Indicates if the point is cloneable or not
        /// </summary>
        public Boolean IsCloneable
        {
            get
            {
                // Every type except FormatedText and Bitmap can be cloned.
                if (m_type.Id != PointTypeEnum.FormatedText && m_type.Id != PointTypeEnum.Bitmap)
                {
                    return true;
                }
                return false;
            }
        }

        public Boolean CanBeReplaced
        {
            get
            {
                // Only these five types allow their data point to be replaced.
                return ( m_type.Id == PointTypeEnum.Analogue
                            ||m_type.Id == PointTypeEnum.Digital
                            ||m_type.Id == PointTypeEnum.Enum
                            ||m_type.Id == PointTypeEnum.Image
                            ||m_type.Id == PointTypeEnum.Text
                        );
            }
        }

        /// <summary>
        /// Create a new point from the current point configuration 
        /// </summary>
        /// <param name="mode">Cloning mode</param>
        /// <returns>IPoint</returns>
        internal virtual IPoint Copy(eCloningMode mode)
        {
            // mode is not used; the result is always a full Clone.
            return (IPoint)this.Clone();
        }
        
        /// <summary>
        /// Internal method that compute the x,y position of the value label
        /// </summary>
        internal virtual Location _computeValueLabelLocation()
        {
            // Name length counted up to m_maxPointLength, plus one column of gap. Example: name at
            // (10,3) with label "Temp" and max 20 gives (15,3); a 25-character label with max 20
            // gives (31,3).
            Int32 lblLength = Math.Min(m_pointLabelLocation.Value.Length, this.m_maxPointLength);
            return new Location((this.m_pointLabelLocation.CurrentLocation.X + lblLength + 1), 
                                this.m_pointLabelLocation.CurrentLocation.Y);
        }

        /// <summary>
        /// Return a point sorting key used to find overlapped points
        /// </summary>
        internal virtual long GetSortKey()
        {
            String key;
            // Row, then column, each zero-padded to three digits. Example: Y=5, X=12 give
            // "005012", parsed to 5012; for coordinates of up to three digits, keys order points
            // row by row, then by column.
            key = this.m_pointLabelLocation.CurrentLocation.Y.ToString("000") + this.m_pointLabelLocation.CurrentLocation.X.ToString("000");

            return long.Parse(key);
        }

        internal void ReplaceDataPoint(EnumDataPoint edp)
        {
            // Attaches the three handlers to the new data point so its changes reach this point.
            this.m_dataPoint = edp;
            ((DataPoint)this.m_dataPoint).PointLabelChanged += new EventHandler(Point_LabelChanged);
            ((DataPoint)this.m_dataPoint).DataPointReplaced += new EventHandler(Point_Replaced);
            ((DataPoint)this.m_dataPoint).PointValueChanged += new EventHandler(Point_ValueChanged);
            return;
        }
        #endregion methods

        #region method that must be in collection
        public override String ToString()
        {
            // Shown in lists as the data point's name.
            return m_dataPoint.PointLabel;
        }
        #endregion method

        #region overload methods for text, enum and numeric

        protected internal virtual Boolean IsOverlapped(IPoint ip)
        {
            //ThisPointLabel
            LocalizedLabel ipLblName = ip.PointLabel as LocalizedLabel;
            LocalizedLabel ipLblValue = ip.PointValueLabel as LocalizedLabel;

            LocalizedLabel thisLblName = this.PointLabel as LocalizedLabel;
            LocalizedLabel thisLblValue = this.PointValueLabel as LocalizedLabel;

            // Any pairing of this point's name or value label with the other point's name or value
            // label counts as an overlap.
            if (thisLblName.IsOverlapped(ipLblName))
            {
                return true;
            }

            if (thisLblName.IsOverlapped(ipLblValue))
            {
                return true;
            }
            
            if (thisLblValue.IsOverlapped(ipLblName))
            {
                return true;
            }

            if (thisLblValue.IsOverlapped(ipLblValue))
            {
                return true;
            }

            // Numeric points also show a unit label; only the other point's unit label is checked
            // here, against this point's name and value.
            if (ip is NumericPoint)
            {
                var numPt = (NumericPoint)ip;
                LocalizedLabel lblUoM = numPt.UoMLabel as LocalizedLabel;

                if (thisLblName.IsOverlapped(lblUoM))
                {
                    return true;
                }

                if (thisLblValue.IsOverlapped(lblUoM))
                {
                    return true;
                }
            }

            return false;
        }        
        #endregion overload methods for text, enum and numeric
    }
}
