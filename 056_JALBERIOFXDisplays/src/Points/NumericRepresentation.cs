/*
 * Holds how a point's numeric value is shown: its unit system, unit label, min/max range, decimal
 * digits, data size and conversion function, plus default and selected flags. Events fire only for
 * the representation that is currently selected, except SelectionChanged, which fires when it
 * becomes selected. A label with a positive user-text index comes from the application's master
 * language, and the label setter replaces that entry and stores the new index. The compile offset
 * for the user table is taken from the same text entry. ParameterStringSource exposes a parameter
 * as a string source under a parent key.
 */
using System;
using System.Text;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class NumericRepresentation : INumericRepresentation, ICloneable, ICompile
    {
        private eMeasureSystem _uomSystem;
        private ISystemUoM _conversionFunction;
        private int _decimalDigits;
        private double _max;
        private double _min;
        private string _uomLabel;
        private int _uomLabelUTId;
        private int _maxDataSize;
        private bool _isDefault;
        private bool _selected;
        private PointTypeEnum _type;
        private DisplayApplication _appl;

        public event EventHandler UoMLabelChanged;
        public event EventHandler DecimalsChanged;
        public event EventHandler SelectionChanged;

        // use this private constructor to create clones
        private NumericRepresentation(NumericRepresentation copy)
        {
            // Fields are copied one by one, so the clone shares the conversion function and
            // application references with the source; event handlers are not copied, so a clone
            // starts with no subscribers.
            this._uomSystem = copy._uomSystem;
            this._uomLabel = copy._uomLabel;
            this._uomLabelUTId = copy._uomLabelUTId;
            this._min = copy._min;
            this._max = copy._max;
            this._maxDataSize = copy._maxDataSize;
            this._decimalDigits = copy._decimalDigits;
            this._conversionFunction = copy._conversionFunction;
            this._isDefault = copy._isDefault;
            this._selected = copy._selected;
            this._type = copy._type;
            this._appl = copy._appl;
        }

        /// <summary>
        /// The default and selected flags start false and the user-text index stays 0 until
        /// SetUomLabelId or the label setter assigns one. The application must be a
        /// DisplayApplication, since the label and offset members reach the language set through
        /// _appl.
        /// </summary>
        internal NumericRepresentation(eMeasureSystem uomSys, string uomLabel, double min, double max, int decimals, int maxDataSize, ISystemUoM convFunct, PointTypeEnum type, IDisplayApplication app)
        {
            this._uomSystem = uomSys;
            this._uomLabel = uomLabel;
            this._min = min;
            this._max = max;
            this._maxDataSize = maxDataSize;
            this._decimalDigits = decimals;
            this._conversionFunction = convFunct;
            this._isDefault = false;
            this._selected = false;
            this._type = type;
            this._appl = app as DisplayApplication;
        }

        public eMeasureSystem UoMSystem
        {
            get { return _uomSystem; }
            set { _uomSystem = value;  }
        }

        public ISystemUoM ConversionFunction
        {
            get { return _conversionFunction; }
            set
            {
                // The old function is kept so the range can be converted from its unit after the
                // field already holds the new one; the old value must not be null.
                ISystemUoM oldVal = _conversionFunction;
                _conversionFunction = value;

                // Min and max are converted so the range keeps the same physical meaning in the
                // new unit, while the decimal digits and label stay unchanged.
                this._max = UoMManager.GetInstance().Convert(this._max, oldVal.Unit, _conversionFunction.Unit);
                this._min = UoMManager.GetInstance().Convert(this._min, oldVal.Unit, _conversionFunction.Unit);
            } // set
        }

        public int DecimalDigits
        {
            get { return _decimalDigits; }
            set
            {
                // Computed before the assignment; a change on an unselected representation, or
                // setting the same value, raises nothing.
                bool changed = (this._selected && _decimalDigits != value);

                _decimalDigits = value;

                if (changed && (DecimalsChanged != null))
                {
                    DecimalsChanged(this, new EventArgs());
                } // if

            } // set
        }

        public double Max
        {
            get { return _max; }
            set { _max = value; }
        }

        public double Min
        {
            get { return _min; }
            set { _min = value; }
        }

        public string UoMLabel
        {
            get
            {
                string ret = this._uomLabel;

                // A positive index means the label is backed by user text, so the master language
                // text wins and is cached in _uomLabel.
                if (_uomLabelUTId > 0)
                {
                    ret = _appl.Languages.GetMasterLanguage()[_uomLabelUTId].Text;
                    _uomLabel = ret;
                }
                return ret;
            }
            set
            {
                if (value != _uomLabel)
                {
                    // The UoM label has changed, if this point is the selected point,
                    // let the listeners know
                    if (this._selected && UoMLabelChanged != null)
                    {
                        UoMLabelChanged(this, new DataPointEventArgs(value));
                    } // if

                    _uomLabel = value;

                    // Update user text if available
                    (this._appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(this._uomLabelUTId, value);
                    this._uomLabelUTId = (this._appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(value, this._appl);
                } // if
            } // set
        } // UoMLabel

        public bool IsSelected
        {
            get
            {
                return this._selected;
            } // get

            set
            {
                // True only on a false-to-true change, so deselecting never raises
                // SelectionChanged.
                bool changed = (_selected != value) ? value : false;
                this._selected = value;

                if (changed && (this.SelectionChanged != null))
                {
                    this.SelectionChanged(this, new EventArgs());
                } // if

            }
        }

        internal void SetUomLabelId(int id)
        {
            this._uomLabelUTId = id;
        }

        internal bool IsDefault
        {
            get { return _isDefault; }
            set { _isDefault = value; }
        }

        internal int GetUoMId()
        {
            return this._uomLabelUTId;
        }

        /// <summary>
        /// Counts the characters left for decimals in a field numLength wide after the integer
        /// digits and the decimal point. For 123.45 and width 8 the text "123" gives 8 - 3 - 1 = 4.
        /// A minus sign counts as a character, and a negative result, such as 12345 in width 5, is
        /// clamped to 0.
        /// </summary>
        private int _getNumDecimals(double num, int numLength)
        {
            double intpart = Math.Truncate(num);

            string intStr = intpart.ToString();
            int numDecimals = numLength - intStr.Length - 1;
            if (numDecimals < 0)
            {
                numDecimals = 0;
            }
            return numDecimals;
        }

        public object Clone()
        {
            return new NumericRepresentation(this);
        }

        #region ICompile Members

        public string GetOffset(eDBTableType type)
        {
            // Default returned for any table other than the user table, or when the label has no
            // user-text entry.
            string retOffset = "FFFF";

            if ((type == eDBTableType.eDBUserTABLE) && (_uomLabelUTId > 0))
            {
                // The offset belongs to the master language's text entry at the label's index, not
                // to this object.
                retOffset = (this._appl.Languages.GetMasterLanguage()[_uomLabelUTId] as ICompile).GetOffset(eDBTableType.eDBUserTABLE);
            }

            return retOffset;
        }

        public void SetOffset(eDBTableType type, string offset)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    } // class NumericRepresentation

    [Serializable]
    internal class ParameterStringSource : IStringSource
    {
        private JALBERIO.Common.Services.IParameter _source;
        private string _name;
        private string _parentKey;
        private int _length;

        /// <summary>
        /// A null name falls back to the parameter's own Name; the length is read once here from
        /// the parameter's type and later changes to it are not seen.
        /// </summary>
        internal ParameterStringSource(JALBERIO.Common.Services.IParameter source, string name, string parentKey)
        {
            this._source = source;

            if (name == null)
            {
                this._name = this._source.Name;
            }
            else
            {
                this._name = name;
            }
            this._parentKey = parentKey;
            this._length = this._source.Type.Length;
		} // ctor

        public string Name
        {
            get 
            {
                return this._name;
            }
        } // Name

        public string Key
        {
            get
            {
                // Built on each read as parent key, a backslash, then the parameter's key, so it
                // follows later changes to the parameter's key.
                return this._parentKey + @"\" + this._source.Key;
            }
        } // Key

        public ePropertyType SourceType
        {
            get 
            {
                // Read live from the parameter rather than stored at construction.
                return this._source.ParameterType;
            }
		} // SourceType

        public int Length
        {
            get 
            {
                return this._length;
            }
        } // Length
    } // class ParameterStringSource
} // namespace JALBERIO.FX.Displays.Points
