/*
 * Converts raw BACnet property value strings into display text for a property table, converts
 * edited text back for the object model, and supplies choice labels for some properties. A single
 * shared instance is created lazily, and its constructor fills a dictionary that maps each
 * property identifier to a formatting callback. GetUIFormatValue looks up the callback for a
 * property, runs it and returns the raw value when none is registered. Most callbacks convert the
 * text with CommProConverter, show the enum name and fall back to an empty string on any
 * exception; the others rewrite comma-separated lists or map bit strings to localized true and
 * false text. ToObjecModelformat and GetUIFormatValuesList work from a property identifier alone
 * and do not use the dictionary.
 */
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Exceptions;
using JALBERIO.CommPro.UI;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Utilities.DesignByContract;
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.XPath;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails
{
    public class UIPropertyTableConverter
    {
        /// <summary>
        /// A value is compared against this text to recognize an invalid float; the priority array
        /// and float callbacks replace an exact match with the localized invalid text.
        /// </summary>
        public const string BACnetInvalidFloatValue = "1.#QNAN";
        private const int INVALID_FLOAT = 0x7F810000;

        #region Private Members
        /// <summary>
        /// The field initializer creates _locRegistry before this body runs, so _registerCallback
        /// can add to it. The generator is created after registration, which is enough because
        /// callbacks are only stored here and read _generator later when they are invoked.
        /// </summary>
        protected UIPropertyTableConverter()
        {
            _registerCallback(); 
            _generator = new CoreGenerator();
        }
  
        /// <summary>
        /// Holds the one shared instance; Instance() sets it on first use.
        /// </summary>
        private static UIPropertyTableConverter _instance;
        /// <summary>
        /// Read only by _unitsCallBack, to look up localized engineering unit names.
        /// </summary>
        private CoreGenerator _generator;

        /// <summary>
        /// Maps a property identifier to the formatter that GetUIFormatValue applies; properties
        /// not in this map are shown as their raw value.
        /// </summary>
        private Dictionary<eBACnetPropertyIdentifier , pLocStringValueCallBack> _locRegistry
             = new Dictionary<eBACnetPropertyIdentifier, pLocStringValueCallBack>();

        /// <summary>
        /// Takes the raw property value string and returns the text to display.
        /// </summary>
        private delegate string pLocStringValueCallBack(string value);

        /// <summary>
        /// Dictionary.Add throws ArgumentException on a duplicate key, so each identifier may be
        /// registered once and a second call on the same instance would throw. Several identifiers
        /// share a callback: status flags, ack required, acked transition and event enable all use
        /// the bit string formatter, and relinquish default and present value both use the invalid
        /// float check.
        /// </summary>
        protected void _registerCallback()
        {
            _locRegistry.Add(eBACnetPropertyIdentifier.ObjectIdentifier,
                _objectIdentifierCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.ObjectType,
                _objectTypeCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.SystemStatus,
                _systemStatusCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.SegmentationSupported,
                _segmentationSupportedCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.ProtocolServicesSupported,
                _servicesSupportedCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.ProtocolObjectTypesSupported,
                _objectsSupportedCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.FXStatus,
                _fxStatusCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.SupportedServices,
                _supportedServiceCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.CharSet,
                _charSetCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.Units,
                _unitsCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.StatusFlags,
                _bitStringCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.RelinquishDefault,
                _invalidFloatValueCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.EventState,
                _eventStateCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.PresentValue,
                _invalidFloatValueCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.Reliability,
                _reliabilityValueCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.PriorityArray,
                _priorityArrayValueCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.FamilyID,
                _familyIDValueCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.AckRequired,
               _bitStringCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.AckedTransition,
                _bitStringCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.EventEnable,
                _bitStringCallBack);
            _locRegistry.Add(eBACnetPropertyIdentifier.EventTimeStamps,
                _eventTimeStampCallBack);
        }

       /// <summary>
       /// Converts the text to a reliability enum and shows its name via ToString; any exception
       /// from the conversion gives an empty string, so the cell stays blank instead of the call
       /// failing. The system status, segmentation, object type, FX status, event state and char
       /// set callbacks follow the same pattern.
       /// </summary>
       private string _reliabilityValueCallBack(string value)
       {
           string ret = null;
           try
           {
               ret = CommProConverter.ToBACnetReliability(value).ToString();
           }
           catch (Exception)
           {
               ret = string.Empty;
           }
           Check.Ensure(ret != null);
           return ret;
       }

       /// <summary>
       /// Shows only the instance number taken from the object identifier. There is no try here, so
       /// a conversion failure reaches GetUIFormatValue, which turns only ApplicationException into
       /// the raw value.
       /// </summary>
       private string _objectIdentifierCallBack(string value)
       {
           string ret = null;
           int object_id = CommProConverter.ToBACnetObjectIdentifier(value);          
           ret = CommProUtility.GetObjInstanceFromObjIdentifier(object_id).ToString();

           Check.Ensure(ret != null);
           return ret;
       }

        private string _systemStatusCallBack(string value)
        {
            string ret = null;
            try
            {
                ret = CommProConverter.ToBACnetSystemStatus(value).ToString();
            }
            catch (Exception)
            {
                ret = string.Empty;
            }
            Check.Ensure(ret != null);
            return ret;
        }

        private string _segmentationSupportedCallBack(string value)
        {
            string ret = null;
            try
            {
                ret = CommProConverter.ToBACnetSegmenation(value).ToString();
            }
            catch (Exception)
            {
                ret = string.Empty;
            }
            Check.Ensure(ret != null);
            return ret;
        }

        private string _objectTypeCallBack(string value)
        {
            string ret = null; 
            try
            {
                ret = CommProConverter.ToBACnetObjectType(value).ToString();
            }
            catch (Exception)
            {
                ret = string.Empty;
            }
            Check.Ensure(ret != null);
            return ret;
        }

        private string _fxStatusCallBack(string value)
        {
            string ret = null;
            try
            {
                ret = CommProConverter.ToBACnetFxStatus(value).ToString();
            }
            catch (Exception)
            {
                ret = string.Empty;
            }

            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// The value is displayed as received: ret is the input string and is returned as is.
        /// </summary>
        private string _servicesSupportedCallBack(string value)
        {
            string ret = value;
            List<int> enablelist = new List<int>();

            // iterate the string
            StringBuilder strBuilder = new StringBuilder(value);
            for (int i = 0; i < strBuilder.Length; ++i)
            {
                char c = strBuilder[i];
                if (c == '1')
                {
                    // this bit is active when it is '1'
                    enablelist.Add(i);
                }
            }

            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// Like _servicesSupportedCallBack, the returned text is the input string unchanged.
        /// </summary>
        private string _objectsSupportedCallBack(string value)
        {
            string ret = value;
            List<int> enablelist = new List<int>();

            // iterate the string
            StringBuilder strBuilder = new StringBuilder(value);
            for (int i = 0; i < strBuilder.Length; ++i)
            {
                char c = strBuilder[i];
                if (c == '1')
                {
                    // this bit is active when it is '1'
                    enablelist.Add(i);
                }
            }

            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// Splits the comma list, swaps each entry equal to BACnetInvalidFloatValue for the
        /// localized invalid text and joins the entries again. For example "12.5,1.#QNAN" becomes
        /// "12.5," followed by the invalid text. Entries are not trimmed, so one with a leading
        /// space does not match.
        /// </summary>
        private string _priorityArrayValueCallBack(string value)
        {
            string ret = value;
            string invalidReplacmentValue = Utilities.GetTextFromKey(eLocalization.KEY_INVALID);
            string[] elements = value.Split(',');
            StringBuilder builder = new StringBuilder();
            for (int i = 0; i < elements.Length; ++i)
            {
                if (elements[i].CompareTo(BACnetInvalidFloatValue) == 0)
                {
                    elements[i] = invalidReplacmentValue;
                }
                builder.Append(elements[i]);
                builder.Append(',');
            }
            // Removes the comma appended after the last entry; Split returns at least one element,
            // so for an empty value the builder holds a single comma and the result is an empty
            // string.
            builder.Remove(builder.Length - 1 , 1);
            ret = builder.ToString();
            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// Ignores the value and always shows the same fixed text.
        /// </summary>
        private string _supportedServiceCallBack(string value)
        {
            string ret = null;

            ret = "FX Supported Service";

            Check.Ensure(ret != null);
            return ret;
        }

        private string _eventStateCallBack(string value)
        {
            string ret = null;
            try
            {
                ret = CommProConverter.ToBACnetEventState(value).ToString();
            }
            catch (Exception)
            {
                ret = string.Empty;
            }
            Check.Ensure(ret != null);
            return ret;
        }

        private string _charSetCallBack(string value)
        {
            string ret = null;
            try
            {
                ret = CommProConverter.ToBACnetFxCharSet(value).ToString();
            }
            catch (Exception)
            {
                ret = string.Empty;
            }
            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// Shows the localized unit name from the generator. If that lookup throws XPathException,
        /// the enum name is shown instead, and any other exception gives an empty string. An
        /// exception thrown inside the XPathException handler is not caught by the following catch
        /// clause and leaves the method.
        /// </summary>
        private string _unitsCallBack(string value)
        {
            string ret = null;
            try
            {
                eBACnetEngineeringUnits units = CommProConverter.ToBACnetUnits(value);
                ret = _generator.GetLocString(units);
            }
            catch (XPathException)
            {
                ret = CommProConverter.ToBACnetUnits(value).ToString();
            }
            catch (Exception)
            {
                ret = string.Empty;
            }
            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// Maps each character to localized text: '1' becomes the true text and any other character
        /// becomes the false text. For example "100" gives the true text followed by the false text
        /// twice, separated by commas. An empty value gives an empty string.
        /// </summary>
        private string _bitStringCallBack(string value)
        {
            string ret = null;
            try
            {
                // it should be true or false array
                StringBuilder sb = new StringBuilder(value.Length);
                for (int i = 0; i < value.Length; ++i)
                {
                    char c = value[i];
                    if (c == '1')
                    {
                        sb.Append(BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_TRUE));
                    }
                    else
                    {
                        sb.Append(BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_FALSE));
                    }
                    // add delimiter if it not the last one
                    if (i != (value.Length - 1))
                    {
                        sb.Append(',');
                    }
                }

                ret = sb.ToString();
            }
            catch (Exception)
            {
                ret = string.Empty;
            }
            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// Replaces any comma-separated entry that contains '*' with "-", keeping entry order. For
        /// example "a,*,b" becomes "a,-,b". Split runs before the try, so an exception from it is
        /// not turned into "Error".
        /// </summary>
        private string _eventTimeStampCallBack(string value)
        {
            string ret = null;
            string[] stringArr = value.Split(',');

            try
            {
                StringBuilder builder = new StringBuilder();
                for (int i = 0; i < stringArr.Length; ++i)
                {
                    string temp = stringArr[i];
                    if (temp.Contains("*"))
                    {
                        temp = "-";
                    }
                    builder.Append(temp);
                    if (i != (stringArr.Length - 1))
                    {
                        builder.Append(',');
                    }
                }
                ret = builder.ToString();
            }
            catch (Exception)
            {                
                ret = "Error";
            }

            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// Returns the value unchanged unless it marks an invalid float, in which case it returns
        /// the localized invalid text. An exact match with BACnetInvalidFloatValue is checked
        /// first; otherwise the value is parsed and a NaN result also counts as invalid.
        /// float.Parse uses the current culture, so text equal to that culture's NaN symbol is
        /// treated as invalid. Text that fails to parse with FormatException is returned as is.
        /// </summary>
        private string _invalidFloatValueCallBack(string value)
        {
            string ret = null;
            bool isFloatNaN = false;

            ret = value;

            try
            {
                // is float though 
                if(value.CompareTo(BACnetInvalidFloatValue) == 0)
                {
                    isFloatNaN = true;
                }
                else
                {
                    float validation = float.Parse(value);
                    if (float.IsNaN(validation))
                    {
                        isFloatNaN = true;
                    }
                }
            }
            catch (System.FormatException)
            {
                // parsing float error, possibly, we cant parse #QNAN
                if (value.CompareTo(BACnetInvalidFloatValue) == 0)
                {
                    isFloatNaN = true;
                }
            }

            if (isFloatNaN == true)
            {
                ret = Utilities.GetTextFromKey(eLocalization.KEY_INVALID);
            }

            return ret;
        }

        /// <summary>
        /// Parses the value as a decimal integer and shows it in uppercase hex with a leading "0".
        /// For example "26" becomes 26, then "1A", then "01A", and "5" becomes "05". Non-numeric or
        /// out-of-range text makes Convert throw, and the original value is returned.
        /// </summary>
        private string _familyIDValueCallBack(string value)
        {
            string ret = string.Empty;

            try
            {
                int familyNumber = Convert.ToInt32(value);
                ret = "0" + familyNumber.ToString("X");
            }
            catch (Exception)
            {
                ret = value;
            }

            return ret;
        }
        #endregion

        #region Public Members
        /// <summary>
        /// The first call creates the instance, which also builds the callback registry; later
        /// calls return that same object.
        /// </summary>
        public static UIPropertyTableConverter Instance()
        {
            if (_instance == null)
            {
                _instance = new UIPropertyTableConverter();
            }
            return _instance;
        }

        /// <summary>
        /// The int identifier is cast to the enum for the lookup, and TryGetValue leaves callBack
        /// null when nothing is registered, in which case the raw value is used. Only
        /// ApplicationException and its subclasses thrown by a callback are replaced by the raw
        /// value; other exceptions propagate to the caller. The postcondition requires a non-null
        /// result.
        /// </summary>
        public string GetUIFormatValue(BACnetProperty property)
        {
            string ret = null;
            pLocStringValueCallBack callBack = null; 
            _locRegistry.TryGetValue((eBACnetPropertyIdentifier)property.BACnetPropertyIdentifier,
                out callBack);
            try
            {
                if (callBack != null)
                {
                    ret = callBack(property.Value);
                }
                else
                {
                    ret = property.Value;
                }
            }
            catch (System.ApplicationException)
            {
                ret = property.Value;
            }
            Check.Ensure(ret != null);
            return ret;
        }

        /// <summary>
        /// Converts edited display text back into the form stored on the object model. Only CharSet
        /// is changed: the text is converted to eBACnetFxCharSet and stored as its numeric value,
        /// so a member whose value is 2 is stored as "2". The listed identifiers and every other
        /// identifier pass through unchanged. Exceptions from the CharSet conversion are not caught
        /// here.
        /// </summary>
        public string ToObjecModelformat(int propId, string value)
        {
            string ret = null;
            switch (propId)
            {
                case (int)eBACnetPropertyIdentifier.Description:
                case (int)eBACnetPropertyIdentifier.Location:
                case (int)eBACnetPropertyIdentifier.MaxInfoFrames:
                case (int)eBACnetPropertyIdentifier.MaxMasters:
                case (int)eBACnetPropertyIdentifier.PresentValue:
                    {
                        ret = value;
                    }
                    break;
                case (int)eBACnetPropertyIdentifier.CharSet:
                    {
                        eBACnetFxCharSet charSet = CommProConverter.ToBACnetFxCharSet(value);
                        ret = ((int)charSet).ToString();
                    }
                    break;
                default:
                    {
                        ret = value;
                    } break;
            }

            return ret;
        }

        /// <summary>
        /// Returns the labels an editor offers for a property. The result is null for identifiers
        /// that are not listed, and for PresentValue when the object type is not MSV, BI, BO or BV.
        /// </summary>
        public string[] GetUIFormatValuesList(ICommProObject obj , BACnetProperty property)
        {
            string[] ret = null;
            switch (property.BACnetPropertyIdentifier)
            {
                case (int)eBACnetPropertyIdentifier.AckedTransition:
                case (int)eBACnetPropertyIdentifier.AckRequired:
                case (int)eBACnetPropertyIdentifier.EventEnable:
                // Event time stamps use the same three transition labels as the ack and event
                // enable bit properties.
                case (int)eBACnetPropertyIdentifier.EventTimeStamps:
                    {
                        // transition enum
                        ret = new string[3];
                        ret[0] = "To-OffNormal";
                        ret[1] = "To-Fault";
                        ret[2] = "To-Normal";
                    }
                    break;
                case (int)eBACnetPropertyIdentifier.OutOfService:
                case (int)eBACnetPropertyIdentifier.Polarity:
                    {
                        ret = new string[2];
                        ret[0] = "0";
                        ret[1] = "1";
                    }
                    break;
                case (int)eBACnetPropertyIdentifier.PresentValue:
                    {
                        // Multi-state value labels come from the object's StateText list, and
                        // empty entries are replaced by their 1-based position. For example
                        // "Off,,Auto" gives Off, 2 and Auto.
                        if (obj.Type() == eBACnetObjectTypes.MSV)
                        {
                            string tmp = obj[eBACnetPropertyIdentifier.StateText].Value;
                            ret = tmp.Split(',');

                            for (int i = 0; i < ret.Length; ++i)
                            {
                                if (ret[i] == String.Empty)
                                {
                                    ret[i] = (i + 1).ToString();
                                }
                            }
                        }
                        else if (obj.Type() == eBACnetObjectTypes.BI 
                            || obj.Type() == eBACnetObjectTypes.BO 
                            || obj.Type() == eBACnetObjectTypes.BV)
                        {
                            // For binary objects, index 0 holds the inactive text and index 1 the
                            // active text, each falling back to "0" or "1" when empty.
                            ret = new string[2];

                            // set inactive text
                            string tmpString = obj[eBACnetPropertyIdentifier.InactiveText].Value;
                            ret[0] = (tmpString.Length > 0) ? tmpString : "0";

                            // set active text
                            tmpString = obj[eBACnetPropertyIdentifier.ActiveText].Value;
                            ret[1] = (tmpString.Length > 0) ? tmpString : "1";
                        }
                    }
                    break;
                case (int)eBACnetPropertyIdentifier.Priority:
                    {
                        ret = new string[3];
                        // Labels are built from the zero-based loop index, giving "Priority 0"
                        // through "Priority 2".
                        for(int i = 0; i < ret.Length ; ++i)
                        {
                            ret[i] = "Priority " + i;
                        }
                    }
                    break;
                case (int)eBACnetPropertyIdentifier.PriorityArray:
                    {
                        BACnetResourcesManager locManager = BACnetResourcesManager.Instance();
                        // Sixteen localized labels, one for each priority slot in order.
                        ret = new string[16];
                        ret[0] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_1);
                        ret[1] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_2);
                        ret[2] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_3);
                        ret[3] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_4);
                        ret[4] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_5);
                        ret[5] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_6);
                        ret[6] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_7);
                        ret[7] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_8);
                        ret[8] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_9);
                        ret[9] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_10);
                        ret[10] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_11);
                        ret[11] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_12);
                        ret[12] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_13);
                        ret[13] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_14);
                        ret[14] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_15);
                        ret[15] = locManager.GetTextFromKey(eLocalization.KEY_PRIORITY_CHILD_16);
                    }
                    break;
                case (int)eBACnetPropertyIdentifier.CharSet:
                    {
                        // states
                        ret = System.Enum.GetNames(typeof(eBACnetFxCharSet));
                    }
                    break;
                case (int)eBACnetPropertyIdentifier.StatusFlags:
                    {
                        // Four fixed labels for the status flag bits, in this order.
                        ret = new string[4];
                        ret[0] = "In Alarm";
                        ret[1] = "Fault";
                        ret[2] = "Overriden";
                        ret[3] = "Out of Service";
                    }
                    break;
                case (int)eBACnetPropertyIdentifier.StateText:
                    {
                        // Numbered labels are built only when NumberOfStates is supported, the
                        // object is not in a failure state, and the number of comma-separated
                        // entries in this property equals NumberOfStates. For example 3 entries
                        // with NumberOfStates "3" gives "State 0" to "State 2". In every other
                        // case the result is a one-element array whose element is null.
                        // Non-numeric NumberOfStates text makes Convert.ToInt32 throw, and it is
                        // not caught here.
                        if (obj[eBACnetPropertyIdentifier.NumberOfStates].CommissioningQualifiers.IsSupported
                            && !obj.FailureState)
                        {
                            string tmp = property.Value;
                            int length = tmp.Split(',').Length;
                            int numOfState = Convert.ToInt32(obj[eBACnetPropertyIdentifier.NumberOfStates].Value);
                            if (numOfState == length)
                            {
                                ret = new string[numOfState];
                                for (int i = 0; i < numOfState; ++i)
                                {
                                    ret[i] = "State " + i;
                                }
                            }
                            else
                            {
                                ret = new string[1];
                            }
                        }
                        else
                        {
                            ret = new string[1];
                        }
                    }
                    break;
                default:
                    break;
            }
            return ret;
        }
        #endregion
    }
}
