using System;
using System.Xml;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// Data point for a system item
    /// </summary>
    [Serializable()]
    public class SystemDataPoint: DataPoint,ISystemDataPoint
    {
        /// <summary>
        /// Member for the system item referenced by this data point 
        /// </summary>
        private ISystem _referencedItem;

        /// <summary>
        /// Maximum value allowed to be associated to the system item
        /// </summary>
        private double _max; 

        /// <summary>
        /// Minum value allowed to be assciated to the system item
        /// </summary>
        private double _min; 

        /// <summary>
        /// The maximum validity range of the point
        /// </summary>
        private double _validityRangeMax; 
        
        /// <summary>
        /// The out of min validity range of the system item
        /// </summary>
        private double _validityRangeMin;

        /// <summary>
        /// Passowrd level to be assigned to the system item
        /// </summary>
        private ILevel _passwordLevel;

        #region C-Tor

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="point">Reference to the point to copy from</param>
        internal SystemDataPoint(SystemDataPoint point): base(point)
        {
            // The referenced system item and the password level are shared with the source, not
            // duplicated.
            _max = point._max;
            _min = point._min;
            _referencedItem = point._referencedItem;
            _validityRangeMax = point._validityRangeMax;
            _validityRangeMin = point._validityRangeMin;
            _passwordLevel = point._passwordLevel;
        }

        /// <summary>
        /// Constructs a system data point suppling the basic informations.
        /// </summary>
        /// <param name="name">Name of the data points</param>
        /// <param name="refItem">Owner of the points</param>
        /// <param name="pwdLevel">Password level of the point</param>
        /// <param name="min">minimum validity range of the point</param>
        /// <param name="max">maximum validity range of the system item</param>
        /// <param name="appl">Application reference</param>
        internal SystemDataPoint(string name, ISystem refItem, ILevel pwdLevel, double min, double max, DisplayApplication appl):base(name,appl)
        {
            _referencedItem = refItem;
            _passwordLevel = pwdLevel;
            _max = max;
            _min = min;
            // Validity range starts equal to the given min and max. The two pairs can then be
            // changed separately through their setters.
            _validityRangeMax = max;
            _validityRangeMin = min;
        }
        #endregion
        #region Public Propertees
        public override String PointValueLabel
        {
            get
            {
                // Flattens the label to the display's MaxValueLength. This assumes that the
                // display's CharactersInfo is the CharactersInfo class.
                return (_appl.Display.CharactersInfo as CharactersInfo).GetFlat(m_label, _appl.Display.PointsInfo.MaxValueLength);
            }
        }
        #endregion
        #region ISystemDataPoint Members

        /// <summary>
        /// Handle for the maximum validity range of the system item
        /// </summary>
        public double Max
        {
            get
            {
                return _max;
            }
            set
            {
                _max = value;
            }
        }

        /// <summary>
        /// Handle for the minimum validity range of the system item
        /// </summary>
        public double Min
        {
            get
            {
                return _min;
            }
            set
            {
                _min = value;
            }
        }

        /// <summary>
        /// Handle for the out of minimum value of the system item
        /// </summary>
        public double ValidityRangeMin
        {
            get
            {
                return _validityRangeMin;
            }
            set
            {
                _validityRangeMin = value;
            }
        }

        /// <summary>
        /// Handle for the out of maximum value of the system item
        /// </summary>
        public double ValidityRangeMax
        {
            get
            {
                return _validityRangeMax;
            }
            set
            {
                _validityRangeMax = value;
            }
        }

        /// <summary>
        /// Handle for the system item reference to which a system item is associated
        /// </summary>
        public ISystem ReferencedItem
        {
            get
            {
                return _referencedItem;
            }
            set
            {
                _referencedItem = value;
            }
        }

        /// <summary>
        /// Handle for the password level associated to the system item.
        /// </summary>
        public ILevel PasswordLevel
        {
            get
            {
                return _passwordLevel;
            }
            set
            {
                _passwordLevel = value;
            }
        }
        #endregion

        #region ICloneable Members

        /// <summary>
        /// Function to clone this point. This function should never be actually used.
        /// </summary>
        /// <returns>Nothing, throws an exception</returns>
        public override object Clone()
        {
            // Always throws, so any path that clones a system data point fails at run time.
            throw (new InvalidOperationException("System DataPoints cannot be cloned"));
        }
        #endregion
        #region ISerializable Members

        protected internal override void InnerSerialize(XmlDocument doc, XmlNode dataPointNode)
        {
            // Only the current min and max are written, not the validity range. The password level
            // and the referenced item must be set, or reading their Id throws.
            XmlUtility.AddAttribute(doc, dataPointNode, PointsInfo.APD_DATAPOINT_PWDLEVEL, _passwordLevel.Id);
            XmlUtility.AddAttribute(doc, dataPointNode, PointsInfo.APD_DATAPOINT_MIN, _min);
            XmlUtility.AddAttribute(doc, dataPointNode, PointsInfo.APD_DATAPOINT_MAX, _max);
            XmlUtility.AddAttribute(doc, dataPointNode, PointsInfo.APD_DATAPOINT_SYSTEMID, _referencedItem.Id);
         }
        #endregion
    }
}
