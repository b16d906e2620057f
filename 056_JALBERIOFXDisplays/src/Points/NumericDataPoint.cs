/*
 * Models a numeric data point tied to an application item with a numeric type. It holds the
 * point's data width, decimal limits, validity range, invalid-value label and a set of numeric
 * representations, each bound to a measurement system and unit. The selected representation drives
 * the "X" value mask in PointValueLabel and the bounds in GetMin and GetMax, which convert its
 * limits back to the item's SI unit through the shared UoMManager. SetRepresentations wires
 * representation events to this point, so decimal or selection changes raise the value-changing
 * notification and UoM label changes are passed on through UoMLabelChanged. The invalid label is
 * kept in the application's language set and referenced by index, which GetOffset and SerializeEx
 * use.
 */
using System;
using System.Text;
using Common = JALBERIO.Common;
using XmlUtility = JALBERIO.Utilities.Xml.XmlUtility;
using System.Xml;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Collections.Generics;
using System.Drawing;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.FX.Displays.Languages;

namespace JALBERIO.FX.Displays.Points
{
	/// <summary>
	/// Represents a fundamental numeric numeric  piece of data in an
	/// <see cref="IDisplayApplication"/>
	/// </summary>
    [Serializable]
    public class NumericDataPoint : ControlDataPoint, JALBERIO.Common.Displays.Points.INumericDataPoint, ICompilableNumericDataPoint
	{
		#region Fields

        /// <summary>
        /// Current  UoM Label description.
        /// </summary>      
        internal protected String _uomLabel;

		/// <summary>
		///  Whether the specific micro controller should send an invalid value when the microcontrollers finds that invalid value.
		/// </summary>
		private bool _sendInvalid;

        /// <summary>
        /// Invalid value of this numeric data point.
        /// </summary>
        private String _invalidLabel;

        /// <summary>
        /// Invalid label reference id.
        /// </summary>
        private int _invalidLabelUTID;

        /// <summary>
        /// SIze of this numeric data point data  
        /// </summary>
        private int _dataSize;

        /// <summary>
        /// Maximun data with of this point DB.
        /// </summary>
        private int _maxDataSize;

        /// <summary>
        /// Maximun decimal precision calculated for this point. 
        /// </summary>
        private int _maxDecimals;

        /// <summary>
        /// All defined representations.  User can choose right representation for default display, per trend and per event point.
        /// </summary>
        private ObservableSet<INumericRepresentation> _representations;

        /// <summary>
        /// If the value of this point goes below this value, app should send an invalid value  in order to stop following this input usage.
        /// </summary>
        private Double _validityRangeMin;

        /// <summary>
        /// If the value of this point goes above this value, app should send an invalid value  in order to stop following this input usage.
        /// </summary>
        private Double _validityRangeMax;

		/// <summary>
		/// Minimum of the related item's type.
		/// </summary>
		private double _relatedItemMin;

		/// <summary>
		/// Maximum of the related item's type.
		/// </summary>
		private double _relatedItemMax;

        /// <summary>
        /// Raised with a DataPointEventArgs carrying the new label, and only when the
        /// representation that reported the change is the selected one; NumericPoint subscribes to
        /// it to update its UoM label text.
        /// </summary>
        public event EventHandler UoMLabelChanged;

		#endregion

        /// <summary>
        /// Used only by Clone: copies the scalar settings and calls Clone on the representation set
        /// instead of assigning the same set object.
        /// </summary>
        private NumericDataPoint(NumericDataPoint point) : base(point) 
        {
            _sendInvalid = point._sendInvalid;            
            _invalidLabel = point._invalidLabel;
            _invalidLabelUTID = point._invalidLabelUTID;
            _dataSize = point._dataSize;
            _representations =  point._representations.Clone();
            _validityRangeMin = point._validityRangeMin;
            _validityRangeMax = point._validityRangeMax;
            _relatedItemMax = point._relatedItemMax;
            _relatedItemMin = point._relatedItemMin;
            _maxDataSize = point._maxDataSize;
            _maxDecimals = point._maxDecimals;
        }

		#region Constructors

        /// <summary>
        /// The data size starts at the maximum width, and the validity range takes max and min
        /// exactly as passed. The referenced item's type must be an INumericType or the casts below
        /// throw.
        /// </summary>
        internal NumericDataPoint(string name, JALBERIO.Common.Items.IApplicationItem refItem, ILevel pwdLevel, bool sendInvalid, string invalidLabel, int maxDataSize, int maxDecimals, double max, double min, DisplayApplication appl)
            : base(name, refItem, pwdLevel, appl)
		{            
			_invalidLabel = invalidLabel;			
			_sendInvalid = sendInvalid;
            _dataSize = maxDataSize;      
            _maxDataSize = maxDataSize;
            _maxDecimals = maxDecimals;

            _validityRangeMin = min;
            _validityRangeMax = max;

			// These related-item bounds are read from the type's InternalValue, and
			// GetValidityRangeMin and GetValidityRangeMax later convert them from the type's SI
			// unit.
			_relatedItemMin = ((JALBERIO.Common.Types.INumericType)refItem.Type).Min.InternalValue;
			_relatedItemMax = ((JALBERIO.Common.Types.INumericType)refItem.Type).Max.InternalValue;
		}
		#endregion

        #region  Private methods
        /// <summary>
        /// Handler that SetRepresentations attaches to each representation's UoMLabelChanged. It
        /// stores the new label whichever representation sent it, but forwards it to this point's
        /// subscribers only when the sender is selected; the args must be a DataPointEventArgs.
        /// </summary>
        internal void Point_UoMLabelChanged(object sender, EventArgs e)
        {
            this._uomLabel = ((DataPointEventArgs)e).Label;
            INumericRepresentation nr = sender as INumericRepresentation;
            if (nr.IsSelected && UoMLabelChanged != null)            
            UoMLabelChanged(this, new DataPointEventArgs(this._uomLabel));          
        }

        /// <summary>
        /// Attached to every representation's DecimalsChanged and SelectionChanged, so either
        /// change raises the value-changing notification for this point.
        /// </summary>
        internal void Point_ValueChanged(object sender, EventArgs e)
        {
            OnPointValueChanging(this);
        }


        #endregion

		#region Properties



        /// <summary>
        /// Builds an 'X' mask as wide as the value from the first selected representation found;
        /// with no selected representation, including an empty set, the mask is an empty string.
        /// </summary>
        public override string PointValueLabel
        {
            get
            {
                string ret = "";
                string xSeries;
                NumericRepresentation selectedRep = null;
                foreach (NumericRepresentation nr in _representations)
                {
                    if (nr.IsSelected)
                    {
                        selectedRep =  nr;
                        break;
                    }
                }

                if (selectedRep != null)
                {
                    int decimalDigits = selectedRep.DecimalDigits;
                    // Positions left for the integer part once the decimal digits are reserved.
                    int xLength = _dataSize - decimalDigits;

                    // Example: with _dataSize 6 and 2 decimals, xLength is 4 and the mask is
                    // "XXX.XX". One integer position gives way to the decimal point, so the mask
                    // stays 6 characters wide.
                    if (decimalDigits > 0 && xLength > 0)
                    {
                        xSeries = new string('X', xLength - 1);
                        ret = xSeries + "." + new string('X', decimalDigits);
                    }
                    else if (xLength > 0)
                    {
                        // Example: with size 6 and 0 decimals, xLength is 6 and the mask is
                        // "XXXXXX".
                        ret = new string('X', xLength);
                    }
                    else
                    {
                        // Reached when the decimals are at least the data size. Example: size 2
                        // with 3 decimals gives xLength -1, so the mask falls back to the full
                        // width with no point.
                        ret = new string('X', _dataSize);
                    }
                }
                return ret;
            }
        }
		/// <summary>
		/// Gets or sets whether the specific micro controller should send an invalid value when the microcontrollers finds that invalid value.
		/// </summary>
		public bool SendInvalid
		{
			get
			{
				return _sendInvalid;
			}
			set
			{
				_sendInvalid = value;
			}
		}
  
        /// <summary>
        /// Gets or sets invalid value of this numeric data point.
        /// </summary>
        public String InvalidLabel
        {
            get 
            {
                // With a positive text index, the label is reread from the master language and
                // cached in _invalidLabel, so the language set wins over the stored text. An index
                // of 0 or less returns the stored text.
                string invalidLabel = _invalidLabel;
                if (_invalidLabelUTID > 0)
                {
                    invalidLabel = _appl.Languages.GetMasterLanguage()[_invalidLabelUTID].Text;
                    _invalidLabel = invalidLabel;
                }                                
                return invalidLabel;                              
            }
            set
            {
                // Only a different value touches the language set: the text at the old index is
                // removed, the new text is added, and the returned index replaces
                // _invalidLabelUTID.
                if (value != _invalidLabel )
                {
                    _invalidLabel = value;
                    ((ApplicationLanguageSet)_appl.Languages).RemoveTextByIndex(_invalidLabelUTID, value);
                   _invalidLabelUTID = ((ApplicationLanguageSet)_appl.Languages).AddTextAndGetIndex(value,_appl);
                }
            }
        }

        /// <summary>
        /// Gets or sets SIze of this numeric data point data 
        /// </summary>
        public int DataSize
        {
            get
            {
                return _dataSize;
            }
            set
            {
                // Changing the width recomputes every representation's Min and Max from the
                // current validity range, truncated against the new size. The value-changing
                // notification is raised afterwards, once those bounds are updated.
                _dataSize = value;
                resetValidityRanges();
                OnPointValueChanging(this);
                //As this value is used to calculate the length of the string in many methods, we should send ValueChanged event.

            }
        }

        /// <summary>
        /// Gets max decimal placess of this numeric data point. 
        /// </summary>
        public int MaxDecimals
        {
            get
            {
                return _maxDecimals;
            }
        }

        /// <summary>
        /// Gets max. data point data length.
        /// </summary>
        public int MaxDataSize
        {
            get
            {
                return _maxDataSize;
            }
        }

        /// <summary>
        /// Assigning through this setter replaces the set without attaching any event handlers;
        /// SetRepresentations is the path that wires them.
        /// </summary>
        public ObservableSet<INumericRepresentation> Representations
        {
            get
            {
                return _representations;
            }
            set
            {
                _representations = value;
            }
        }

        #region INumericDataPoint Members


        /// <summary>
        /// Primary returns the first representation whose UoM system equals the application's
        /// primary system; any other request returns the first one whose system differs. The result
        /// is null when nothing matches, including when the set is empty.
        /// </summary>
        public INumericRepresentation GetRepresentation(NumericRepresentations representation)
        {
            INumericRepresentation retValue = null;            
            if (representation == NumericRepresentations.Primary)
            {
                foreach (NumericRepresentation nr in _representations)
                {
                    if (nr.UoMSystem == _appl.Primary)
                    {
                        retValue = nr;
                        break;
                    }
                }
            }
            else
            {
                foreach (NumericRepresentation nr in _representations)
                {
                    if (nr.UoMSystem != _appl.Primary)
                    {
                        retValue = nr;
                        break;
                    }
                }
            }
            return retValue;
        }


        /// <summary>
        /// Filters the item's compatible units for the given system down to those whose unit id the
        /// display's point type reports as supported. The point type follows the numeric type's
        /// length: 1 selects the byte point type, 2 the numeric point type, and any other length
        /// the long integer point type.
        /// </summary>
        public List<JALBERIO.Common.UoM.ISystemUoM> GetUoMs(JALBERIO.Common.UoM.eMeasureSystem sys, JALBERIO.Common.Displays.IDisplay display)
        {
            JALBERIO.Common.Types.INumericType iType = ReferencedItem.Type as JALBERIO.Common.Types.INumericType;
            List<JALBERIO.Common.UoM.ISystemUoM> systemUoMs = iType.CompatibleUnits[sys];
            INumericPointType pointType;
            PointsInfo pi = (PointsInfo)display.PointsInfo;
            switch (iType.Length)
            {
                case 1:
                    pointType = pi.GetPointType(PointTypeEnum.BytePoint) as INumericPointType;
                    break;
                case 2:
                    pointType = pi.GetPointType(PointTypeEnum.NumericPoint) as INumericPointType;
                    break;
                default:
                    pointType = pi.GetPointType(PointTypeEnum.LongIntegerPoint) as INumericPointType;
                    break;
            }

            List<JALBERIO.Common.UoM.ISystemUoM> ret = new List<JALBERIO.Common.UoM.ISystemUoM>();
            foreach (JALBERIO.Common.UoM.ISystemUoM suom1 in systemUoMs)
            {  
                if (pointType.IsSupported(suom1.UnitID))
                    ret.Add(suom1);
            }
            
            return ret;
        }



        /// <summary>
        /// Converts the related item's max from the type's SI unit into the given unit, stores it
        /// as the current validity max and returns it.
        /// </summary>
        public double GetValidityRangeMax(JALBERIO.Common.UoM.ISystemUoM uom)
        {
            JALBERIO.Common.Types.INumericType myType = this.ReferencedItem.Type as JALBERIO.Common.Types.INumericType;            
            double ret = JALBERIO.Common.UoM.UoMManager.GetInstance().Convert(_relatedItemMax, myType.UnitsOfMeasures[JALBERIO.Common.UoM.eMeasureSystem.SI].Unit, uom.Unit);
            _validityRangeMax = ret;
            ((PointsInfo)_appl.Display.PointsInfo).GetMaxDecimals(myType);
            return ret;
        }


        /// <summary>
        /// Mirror of GetValidityRangeMax for the lower bound; it overwrites _validityRangeMin with
        /// the converted value.
        /// </summary>
        public double GetValidityRangeMin(JALBERIO.Common.UoM.ISystemUoM uom)
        {
            JALBERIO.Common.Types.INumericType myType = this.ReferencedItem.Type as JALBERIO.Common.Types.INumericType;            
            double ret = JALBERIO.Common.UoM.UoMManager.GetInstance().Convert(_relatedItemMin, myType.UnitsOfMeasures[JALBERIO.Common.UoM.eMeasureSystem.SI].Unit, uom.Unit);
            _validityRangeMin = ret;
            ((PointsInfo)_appl.Display.PointsInfo).GetMaxDecimals(myType);
            return ret;
        }

        /// <summary>
        /// Delegates to the shared UoMManager singleton with no rounding applied here.
        /// </summary>
        public double ConvertValue(double originalvalue, JALBERIO.Common.UoM.IBaseUnit startingUom, JALBERIO.Common.UoM.IBaseUnit endingUom)
        {
            double ret = JALBERIO.Common.UoM.UoMManager.GetInstance().Convert(originalvalue, startingUom, endingUom);
            return ret;
        }

        /// <summary>
        /// Returns the same result as the three-argument overload; dataSize and decimals do not
        /// change the value.
        /// </summary>
        public double ConvertValue(double originalvalue, JALBERIO.Common.UoM.IBaseUnit startingUom, JALBERIO.Common.UoM.IBaseUnit endingUom, int dataSize, int decimals)
        {            
            double ret = ConvertValue(originalvalue, startingUom, endingUom);

            return ret;
        }

        /// <summary>
        /// Converts the selected representation's Min from its conversion unit back to the item's
        /// SI unit. A selected NumericRepresentation must exist, since the lookup result is
        /// dereferenced without a check.
        /// </summary>
        public double GetMin()
        {
            NumericRepresentation representation = _representations.Find(nr => nr.IsSelected) as NumericRepresentation;
            JALBERIO.Common.Items.IApplicationItem item = ReferencedItem;
            JALBERIO.Common.UoM.IBaseUnit si = ((JALBERIO.Common.Types.INumericType)item.Type).UnitsOfMeasures[JALBERIO.Common.UoM.eMeasureSystem.SI].Unit;

            JALBERIO.Common.UoM.IBaseUnit other = representation.ConversionFunction.Unit;

            return JALBERIO.Common.UoM.UoMManager.GetInstance().Convert(representation.Min, other, si);
        }

        /// <summary>
        /// Upper-bound counterpart of GetMin, with the same need for a selected representation.
        /// </summary>
        public double GetMax()
        {
            NumericRepresentation representation = _representations.Find(nr => nr.IsSelected) as NumericRepresentation;
            JALBERIO.Common.Items.IApplicationItem item = ReferencedItem;
            JALBERIO.Common.UoM.IBaseUnit si = ((JALBERIO.Common.Types.INumericType)item.Type).UnitsOfMeasures[JALBERIO.Common.UoM.eMeasureSystem.SI].Unit;

            JALBERIO.Common.UoM.IBaseUnit other = representation.ConversionFunction.Unit; 
            return JALBERIO.Common.UoM.UoMManager.GetInstance().Convert(representation.Max, other, si);

        }
        #endregion

        #region AbstractDataPoint Members

        /// <summary>
        /// Builds the copy through the private copy constructor.
        /// </summary>
        public override object Clone()
        {
            return new NumericDataPoint(this);
        }

        /// <summary>
        /// For the IV table the result joins two offset strings: the invalid label's offset from
        /// the master language comes first, followed by the base offset. Every other table type
        /// gets only the base offset.
        /// </summary>
        public override string GetOffset(eDBTableType type)
        {
            string offset = "FFFF";
            if (type == eDBTableType.IV)
            {
                //The offset value for the combined DB.
                //First compile the label...                
                offset = ((ICompile)_appl.Languages.GetMasterLanguage()[_invalidLabelUTID]).GetOffset(type);
                offset += base.GetOffset(type);
            }
            else
            {
                offset = base.GetOffset(type);
            }
            return offset;
        }

        #endregion
        #endregion

        #region ISerializable Members


        /// <summary>
        /// Writes the invalid label index, the send flag, the size, and Min and Max taken from
        /// GetMin and GetMax, so a representation must be selected. ObjItemKey is written only when
        /// PlaceHolderKey is non-empty. Then one Representation element is added per
        /// representation, holding its decimals, UoM system, label id, conversion unit id and
        /// selection flag.
        /// </summary>
        protected internal override void SerializeEx(XmlDocument doc, XmlNode dataPointNode)
        {

            XmlUtility.AddAttribute(doc, dataPointNode, "InvalidLabelId", InvalidLabelUTId);
            XmlUtility.AddAttribute(doc, dataPointNode, "SendInvalid", this.SendInvalid.ToString());
            XmlUtility.AddAttribute(doc, dataPointNode, "Size", this.DataSize);
            XmlUtility.AddAttribute(doc, dataPointNode, "Min", this.GetMin());
            XmlUtility.AddAttribute(doc, dataPointNode, "Max", this.GetMax());
            if (!String.IsNullOrEmpty(this.PlaceHolderKey))
                XmlUtility.AddAttribute(doc, dataPointNode, "ObjItemKey", this.PlaceHolderKey);


            XmlElement reps = XmlUtility.AddNode(doc, dataPointNode, "Representations");
            XmlElement xr;
            foreach (INumericRepresentation nr in _representations)
            {
                xr = XmlUtility.AddNode(doc, reps, "Representation");
                XmlUtility.AddAttribute(doc, xr, "DecDigits", nr.DecimalDigits);
                XmlUtility.AddAttribute(doc, xr, "UoMSystem", nr.UoMSystem);
                XmlUtility.AddAttribute(doc, xr, "UoMLabelId", ((NumericRepresentation)nr).GetUoMId());
                XmlUtility.AddAttribute(doc, xr, "ConversionId", nr.ConversionFunction.UnitID);
                XmlUtility.AddAttribute(doc, xr, "Selected", nr.IsSelected);
            }
        }


        #endregion


        #region Internal methods

        /// <summary>
        /// Stores the range as given, with no unit conversion and no notification;
        /// resetValidityRanges later reads these values as SI.
        /// </summary>
        internal void SetValidityRange(double min, double max)
        {
            _validityRangeMax = max;
            _validityRangeMin = min;
        }

        internal int InvalidLabelUTId { get { return _invalidLabelUTID; } }

        /// <summary>
        /// Sets the text index directly without touching the language set, unlike the InvalidLabel
        /// setter. A positive index makes the next InvalidLabel read take its text from the master
        /// language.
        /// </summary>
        internal void SetInvalidLabelID(int id)
        {
            _invalidLabelUTID = id;
        }


        #endregion

        /// <summary>
        /// Every element must be a NumericRepresentation for the casts. The handlers are added with
        /// +=, so calling this again with the same representations attaches them once more.
        /// </summary>
        internal void SetRepresentations(ObservableSet<INumericRepresentation> representations)
        {
            _representations = representations;
            foreach (INumericRepresentation nr in _representations)
            {
                ((NumericRepresentation)nr).DecimalsChanged+=new EventHandler(Point_ValueChanged);
                ((NumericRepresentation)nr).UoMLabelChanged+=new EventHandler(Point_UoMLabelChanged);
                ((NumericRepresentation)nr).SelectionChanged += new EventHandler(Point_ValueChanged);
            }
        }


        /// <summary>
        /// Reads the stored validity range as SI values and converts both ends into each
        /// representation's unit. It then passes each end through BaseConverter.Truncate with
        /// _maxDecimals and the current _dataSize, and stores the results as that representation's
        /// Min and Max.
        /// </summary>
        private void resetValidityRanges()
        {
            double max = this._validityRangeMax;
            double min = this._validityRangeMin;
            JALBERIO.Common.Types.INumericType myType = ReferencedItem.Type as JALBERIO.Common.Types.INumericType;
            JALBERIO.Common.UoM.IBaseUnit si = myType.UnitsOfMeasures[JALBERIO.Common.UoM.eMeasureSystem.SI].Unit;
            JALBERIO.Common.UoM.UoMManager uoMManager = JALBERIO.Common.UoM.UoMManager.GetInstance();
            foreach (NumericRepresentation nr in _representations)
            {                
                double repMax = uoMManager.Convert(max, si, nr.ConversionFunction.Unit);
                double repMin = uoMManager.Convert(min, si, nr.ConversionFunction.Unit);
                nr.Min = BaseConverter.Truncate(repMin, _maxDecimals, _dataSize);
                nr.Max = BaseConverter.Truncate(repMax, _maxDecimals, _dataSize);
            }            
        }
    }
}
