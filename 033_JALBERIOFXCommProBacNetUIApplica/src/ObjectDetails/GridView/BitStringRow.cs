/*
 * Holds the text shown in the value column for one object property, and converts between that text
 * and the object-model value. The base class reads the property's value through
 * UIPropertyTableConverter. The enumeration classes map numbers to texts, using a one-based or
 * zero-based list. The child-row classes store the whole comma-separated value like their base
 * class, but show only the element at their own index. This lets one property with several
 * elements appear as several rows.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Drawing;
using System.Text.RegularExpressions;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView
{
    /// <summary>
    /// 
    /// </summary>
    public class UIBaseRowData
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="property"></param>
        public UIBaseRowData(BACnetProperty property)
        {
            _BACnetProperty = property;
            // The display name comes from the property's string form, cut by _extractPropertyName.
            _propertyName = _extractPropertyName(_BACnetProperty.ToString());
        }

        #region Fields

        /// <summary>
        /// 
        /// </summary>
        private BACnetProperty _BACnetProperty;

        /// <summary>
        /// 
        /// </summary>
        private string _propertyName = "unknow";

        /// <summary>
        /// 
        /// </summary>
        private string _value = String.Empty;

        #endregion Fields

        #region Members

        public virtual BACnetProperty BACnetProperty
        {
            get { return _BACnetProperty; }
        }

        public virtual string PropertyName()
        {
            return _propertyName;
        }
        public virtual void PropertyName(string str)
        {
            _propertyName = str;
        }

        public virtual string Value()
        {
            return _value;
        }

        public virtual void Value(string s)
        {
            _value = s;
        }

        /// <summary>
        /// A row supports run-time refresh only when the property's commissioning qualifiers mark
        /// it as read on poll.
        /// </summary>
        public virtual bool SupportRunTimeUpdate()
        {
            return _BACnetProperty.CommissioningQualifiers.ReadOnPoll;
        }

        /// <summary>
        /// Returns true only when the converted text differs from the stored one. Value() is
        /// virtual, so in a subclass that overrides the getter, the comparison uses that override's
        /// result.
        /// </summary>
        public virtual bool UpdateFromObjectModel()
        {
            bool bUpdated = false;
            UIPropertyTableConverter converter = UIPropertyTableConverter.Instance();
            string propValue = converter.GetUIFormatValue(_BACnetProperty);
            if (this.Value().CompareTo(propValue) != 0)
            {
                this.Value(propValue);
                bUpdated = true;
            }
            return bUpdated;
        }

        /// <summary>
        /// this function will set the ui value 
        /// </summary>
        /// <param name="newValue">new value as a string</param>
        /// <returns>the new value in the relative bacnetobject model format</returns>
        public virtual string UpdateFromUI(string newValue)
        {
            // The typed text is stored as shown. The returned value comes from the converter,
            // keyed by the property identifier rather than by the property object.
            string newObjectModelValue = null;
            this.Value(newValue);
            newObjectModelValue =
                UIPropertyTableConverter.Instance().ToObjecModelformat(_BACnetProperty.BACnetPropertyIdentifier, newValue);
         
            return newObjectModelValue;
        }

        /// <summary>
        /// invalidate the value due to an acnet communication error
        /// </summary>
        public virtual void Invalidate()
        {
            // Called when the owning object is in a failure state, as in UpdateObjectModelVisitor.
            // The row then shows " - " until the next successful refresh.
            Value(" - ");
        }

        /// <summary>
        /// Get the image
        /// </summary>
        public virtual Image Image
        {
            get { return null; }
        }

        #endregion Members

        /// <summary>
        /// 
        /// </summary>
        /// <param name="propName"></param>
        /// <returns></returns>
        protected string _extractPropertyName(string propName)
        {
            // Only a name with exactly four dot-separated parts is shortened, to its last part:
            // "a.b.c.PresentValue" gives "PresentValue". Any other count of parts returns the
            // string unchanged. The Substring call keeps the whole last part.
            string extractResult = propName;
            char[] delimiters = new char[] { '.' };
            string[] words = propName.Split(delimiters);
            if (words.GetLength(0) == 4)
            {
                string str = words[words.GetUpperBound(0)];
                extractResult = str.Substring(0, str.Length);
            }
            return extractResult;
        }
    }

    /// <summary>
    /// One bit of a bit-string property, shown as its own row with an optional image for the tree
    /// cell.
    /// </summary>
    public class UIChildRowBitString : UIBaseRowData
    {
        private int _indexBit;
        private Image _image;
        public UIChildRowBitString(BACnetProperty property, int index, Image img)
            : base(property)
        {
            _indexBit = index;
            _image = img;
        }

        public UIChildRowBitString(BACnetProperty property, int index)
            : base(property)
        {
            _indexBit = index;
        }


        /// <summary>
        /// Picks one element from the parent's comma-separated value. With the value "a,b,c" and
        /// index 1, the row shows "b". An index past the end shows an empty string.
        /// </summary>
        public override string Value()
        {
            string val = null;
            string[] values = Regex.Split(base.Value(), ",");
            if (_indexBit < values.Length)
            {
                val = values[_indexBit];
            }
            else
            {
                val = String.Empty;
            }
            return val;
        }

        public override Image Image
        {
            get { return _image; }
        }
    }

    /// <summary>
    /// 
    /// </summary>
    public class UIEnumRowData : UIBaseRowData
    {
        /// <summary>
        /// 
        /// </summary>
        protected List<string> _enumsText;

        /// <summary>
        /// 
        /// </summary>
        protected bool _zeroBase;

        /// <summary>
        /// 
        /// </summary>
        /// <param name="enumsText"></param>
        /// <param name="zeroBase"></param>
        /// <param name="property"></param>
        public UIEnumRowData(List<string> enumsText, bool zeroBase, BACnetProperty property) : base(property)
        {
            // zeroBase tells whether the first text stands for model value 0 (true) or 1 (false).
            // The two-argument constructor leaves it false, so that list is one-based.
            _enumsText = enumsText;
            _zeroBase = zeroBase;
        }

        public UIEnumRowData(List<string> enumsText, BACnetProperty property)
            : base(property)
        {
            _enumsText = enumsText;
        }

        /// <summary>
        /// Maps the numeric value to its text. With zeroBase false and texts ["Off","On"], the
        /// value "2" becomes index 1, which is "On". A number outside the list shows the raw
        /// number. Empty input leaves the value unchanged and returns false. Any non-empty value
        /// returns true, even if the text did not change. A non-numeric value makes Convert.ToInt32
        /// throw.
        /// </summary>
        public override bool UpdateFromObjectModel()
        {
            bool result = false;

            UIPropertyTableConverter converter = UIPropertyTableConverter.Instance();
            string propvalue = converter.GetUIFormatValue(BACnetProperty);
            if (propvalue.Length > 0)
            {
                int val = Convert.ToInt32(propvalue);

                if (_zeroBase == false)
                {
                    val--;
                }

                if (val >= 0 && val < _enumsText.Count)
                {
                    Value(_enumsText[val]);
                }
                else
                {
                    Value(propvalue);
                }

                result = true;
            }
            return result;
        }

        /// <summary>
        /// The returned value is the position of the typed text in the list, counted from the base.
        /// With zeroBase false and ["Off","On"], typing "On" starts the count at 1, "Off" does not
        /// match and moves it to 2, and "On" matches, so the result is "2". Text not in the list
        /// returns the base plus the list count.
        /// </summary>
        public override string UpdateFromUI(string newValue)
        {
            string newObjectModelValue = null;
            Value(newValue);
            newObjectModelValue =
                UIPropertyTableConverter.Instance().ToObjecModelformat(BACnetProperty.BACnetPropertyIdentifier, newValue);
            
            int val4ObjectModel = _zeroBase == true ? 0: 1;
            foreach (string str in _enumsText)
            {
                if ( str == newValue )
                {
                    Value(newValue);
                    break;
                }
                val4ObjectModel++;
            }

            newObjectModelValue = val4ObjectModel.ToString();
            return newObjectModelValue;
        }

        /// <summary>
        /// Returns the list itself, not a copy. UIGridTableModel uses it to fill the combo box
        /// items.
        /// </summary>
        public List<string> GetEnumsString()
        {
            return _enumsText;
        }
    }

    public class UIEnumArrayRowData : UIEnumRowData
    {
        public UIEnumArrayRowData(List<string> enumsText, bool zeroBase, BACnetProperty property)
            : base(enumsText, zeroBase, property)
        {

        }

        public UIEnumArrayRowData(List<string> enumsText, BACnetProperty property)
            : base(enumsText, property)
        {

        }

        /// <summary>
        /// Reads the raw property value directly, not through the converter, and maps each
        /// comma-separated element on its own. Any element that cannot be mapped is caught and kept
        /// as raw text. With zeroBase false and texts ["A","B"], "1,NULL,3" becomes "A,NULL,3". The
        /// method always returns true.
        /// </summary>
        public override bool UpdateFromObjectModel()
        {
            bool result = false;

            string propvalue = BACnetProperty.Value;


            string[] tabString = propvalue.Split(new char[] { ',' });


            StringBuilder builder = new StringBuilder();
            foreach (string value in tabString)
            {
                try
                {
                    string str = value;
                    // "NULL" in any letter case is kept as it is and never looked up in the list.
                    if (value.ToUpper().CompareTo("NULL") != 0)
                    {
                        int val = Convert.ToInt32(value);
                        if (_zeroBase == false)
                        {
                            val--;
                        }
                        str = _enumsText[val];
                    }
                    builder.Append(str);
                    builder.Append(',');
                }
                catch (Exception)
                {
                    // A non-numeric element throws a format error, and an index outside the list
                    // throws as well. Both keep the original text. An empty value therefore stays
                    // empty.
                    builder.Append(value);
                    builder.Append(',');
                }
            }
            // remove last appended ','
            builder.Remove(builder.Length - 1, 1);
            // The trailing comma has been removed, so the stored string has one element per source
            // element. Child rows later split on those commas.
            Value(builder.ToString());
            result = true;

            return result;
        }

    }

    /// <summary>
    /// 
    /// </summary>
    public class UIChildPriorityArrayRow : UIBaseRowData
    {
        /// <summary>
        /// 
        /// </summary>
        private int _indexBit;
        private Image _image;
        /// <summary>
        /// 
        /// </summary>
        /// <param name="property"></param>
        /// <param name="index"></param>
        public UIChildPriorityArrayRow(BACnetProperty property, int index)
            : base(property)
        {
            _indexBit = index;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public override string Value()
        {
            // Selects this row's element of the parent's comma-separated value. An index past the
            // end gives an empty string.
            string val = null;
            string[] values = Regex.Split(base.Value(), ",");
            if (_indexBit < values.Length)
            {
                val = values[_indexBit];
            }
            else
            {
                val = String.Empty;
            }
            return val;
        }

        public override Image Image
        {
            get { return _image; }
        }
    }

    /// <summary>
    /// 
    /// </summary>
    public class UIEnumChildPriorityArrayRow : UIEnumArrayRowData
    {
        /// <summary>
        /// 
        /// </summary>
        private int _indexBit;
        private Image _image;
        /// <summary>
        /// 
        /// </summary>
        /// <param name="enumsText"></param>
        /// <param name="zeroBase"></param>
        /// <param name="property"></param>
        /// <param name="index"></param>
        public UIEnumChildPriorityArrayRow(List<string> enumsText, bool zeroBase, BACnetProperty property, int index) : base(enumsText, zeroBase, property)
        {
            _indexBit = index;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public override string Value()
        {
            // base.Value() here reaches the UIBaseRowData getter, because neither enumeration
            // class overrides it. The split therefore runs on the full list that
            // UIEnumArrayRowData.UpdateFromObjectModel mapped to texts.
            string val = null;
            string[] values = Regex.Split(base.Value(), ",");
            if (_indexBit < values.Length)
            {
                val = values[_indexBit];
            }
            else
            {
                val = String.Empty;
            }
            return val;
        }

        public override Image Image
        {
            get { return _image; }
        }
    }
}
