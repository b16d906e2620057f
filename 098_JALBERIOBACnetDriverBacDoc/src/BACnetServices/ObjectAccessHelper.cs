/*
 * Converts BACnet property values between the driver's forms and strings, and from strings into
 * typed values for writing. ConvertSingleResponseData formats the value object from a single read,
 * ConvertMultiResponseData rewrites one text field of a multiple-read response, and
 * ToBacDocObjectType parses a property's string value into a BacDocPropertyData that pairs a value
 * with a BACnetDataType code. The Make*Array methods flatten a property list into three parallel
 * arrays, one entry per item in list order, for a multiple-read request. The conversion used is
 * chosen by property identifier and, for present values, by the object type taken from the object
 * identifier.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

using JALBERIO.Utilities.Tracer;

using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
#pragma warning disable 0108
namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    class ObjectAccessHelper
    {
        private const string BACnetInvalidFloatValue = "1.#QNAN";
        /// <summary>
        /// Stored as the present value of an analog object when its text equals the current
        /// culture's NaN text, in place of a parsed float.
        /// </summary>
        private const int INVALID_FLOAT = 2139160576;

        /// <summary>
        /// Picks a formatting rule by PropertyId; objType is not used. Bit-string properties go
        /// through FromBooleanArray, whole-array reads of list properties are joined with commas,
        /// and booleans become "0" or "1".
        /// </summary>
        internal static string ConvertSingleResponseData(Object pValue, int objType, IPropertyData pValuePropertyData)
        {

            int propId = pValuePropertyData.PropertyId;
            string data = null;

            switch (propId)
            {
                case (int)BACnetPropIdentifier.ACKED_TRANSITIONS:
                case (int)BACnetPropIdentifier.ACK_REQUIRED:
                case (int)BACnetPropIdentifier.EVENT_ENABLE:
                    
                    data = BACnetConverter.FromBooleanArray(pValue);
                    break;
                case (int)BACnetPropIdentifier.OBJECT_LIST:
                    // Only a whole-array read (ArrayIndex -1) delivered as one string is split; a
                    // single element or a non-string value is converted as it is.
                    if (pValue.GetType() == typeof(string) && pValuePropertyData.ArrayIndex == -1)
                    {
                        // split objects
                        string[] lstdata = Regex.Split(Convert.ToString(pValue), "\r\n");
                        StringBuilder sb = new StringBuilder();
                        foreach (string item in lstdata)
                        {
                            if (item.Length > 0)
                            {
                                // Each non-empty line is turned into its numeric object
                                // identifier, so the result is a comma list of integers.
                                sb.Append(BACnetConverter.ToBACnetObjectIdentifier(item).ToString());
                                sb.Append(',');
                            }
                        }
                        // Drops the trailing comma added after the last item, e.g. "a\r\nb\r\n"
                        // becomes "a,b" once each entry has been converted.
                        sb.Remove(sb.Length - 1, 1);
                        data = sb.ToString();
                    }
                    else
                        data = Convert.ToString(pValue);
                    break;
                case (int)BACnetPropIdentifier.PRIORITY_ARRAY:
                case (int)BACnetPropIdentifier.STATE_TEXT:
                    // Same splitting as the object list, but items are kept as text: "1\r\n2\r\n"
                    // becomes "1,2".
                    if (pValue.GetType() == typeof(string) && pValuePropertyData.ArrayIndex == -1)
                    {
                        // split values
                        string[] lstValues = Regex.Split(Convert.ToString(pValue), "\r\n");
                        StringBuilder sbValues = new StringBuilder();
                        foreach (string item in lstValues)
                        {
                            if (item.Length > 0)
                            {
                                sbValues.Append(item);
                                sbValues.Append(',');
                            }
                        }
                        sbValues.Remove(sbValues.Length - 1, 1);
                        data = sbValues.ToString();
                    }
                    else
                        data = Convert.ToString(pValue);
                    break;
                case (int)BACnetPropIdentifier.PROTOCOL_OBJECT_TYPES_SUPPORTED:
                case (int)BACnetPropIdentifier.PROTOCOL_SERVICES_SUPPORTED:
                case (int)BACnetPropIdentifier.STATUS_FLAGS:
                case (int)BACnetPropIdentifier.PULSERATE_MAX_1s:
                    data = BACnetConverter.FromBooleanArray(pValue);

                    break;
                case (int)BACnetPropIdentifier.OUT_OF_SERVICE:
                case (int)BACnetPropIdentifier.POLARITY:
                    // A boolean true becomes "1" and false becomes "0", matching the form
                    // ToBacDocObjectType reads back.
                    bool b = Convert.ToBoolean(pValue);
                    int num = Convert.ToInt32(b);
                    data = num.ToString();
                    break;
                default:
                    data = BACnetConverter.ToString(pValue);
                    break;
            }

            return data;
        }

        /// <summary>
        /// Starts from the text as given and rewrites it only for the property ids listed below;
        /// any other property returns the input unchanged.
        /// </summary>
        internal static string ConvertMultiResponseData(string value, int objId, int propId)
        {
            BACnetObjectTypes objType = (BACnetObjectTypes)BACnetUtility.GetObjTypeFromObjIdentifier(objId);

            string data = value;
            switch (propId)
            {
                case (int)BACnetPropIdentifier.ACKED_TRANSITIONS:
                case (int)BACnetPropIdentifier.ACK_REQUIRED:
                case (int)BACnetPropIdentifier.EVENT_ENABLE:
                case (int)BACnetPropIdentifier.PROTOCOL_OBJECT_TYPES_SUPPORTED:
                case (int)BACnetPropIdentifier.PROTOCOL_SERVICES_SUPPORTED:
                case (int)BACnetPropIdentifier.STATUS_FLAGS:
                case (int)BACnetPropIdentifier.PULSERATE_MAX_1s:
                    // Lower-cases and keeps what follows the first 'b', e.g. "B'1010'" becomes
                    // "'1010'"; with no 'b', IndexOf gives -1 and the whole lower-cased string is
                    // kept.
                    data = data.ToLower();
                    int i = data.IndexOf('b');
                    data = data.Substring(i + 1);
                    break;
                case (int)BACnetPropIdentifier.OUT_OF_SERVICE:
                    // Convert.ToBoolean accepts "True" or "False" in any case; other text throws
                    // out of this method.
                    bool b = Convert.ToBoolean(value);
                    int num = Convert.ToInt32(b);
                    data = num.ToString();
                    break;
                case (int)BACnetPropIdentifier.OBJECT_IDENTIFIER:
                    int tmp = BACnetConverter.ToBACnetObjectIdentifier(value);
                    data = tmp.ToString();
                    break;
                case (int)BACnetPropIdentifier.POLARITY:
                    // Polarity arrives as a number and is re-printed as an integer, so "1" stays
                    // "1" while non-numeric text throws.
                    int num1 = Convert.ToInt32(value);
                    data = num1.ToString(); 
                    break;
                case (int)BACnetPropIdentifier.PRESENT_VALUE:
                    // Only Calendar present values are rewritten, as "1" or "0"; text that is not
                    // a boolean yields "0" instead of throwing. Other object types keep the text.
                    if (objType == BACnetObjectTypes.Calendar)
                    {
                        try
                        {
                            bool bInhibit = Convert.ToBoolean(value);
                            data = Convert.ToInt32(bInhibit).ToString();
                        }
                        catch (Exception e)
                        {
                            data = "0";
                        }
                    }
                    break;
                // These two properties are passed through untouched, like any unlisted property.
                case (int)BACnetPropIdentifier.OUTPUT_UNITS:
                case (int)BACnetPropIdentifier.EVENT_PARAMETERS:
                    break;
                case (int)BACnetPropIdentifier.EFFECTIVE_PERIOD:
                    string period = value.ToString();
                    // Every occurrence of "2155" in the period text is replaced with "any".
                    if (period.Contains("2155"))
                        data = period.Replace("2155", "any");
                    else
                        data = period;
                    break;
                case (int)BACnetPropIdentifier.EVENT_TIME_STAMPS:
                    StringBuilder sb = new StringBuilder(Convert.ToString(value));
                    // Strips the first and last character, e.g. "{x,y}" becomes "x,y"; strings of
                    // two characters or fewer are kept as they are.
                    if (sb.Length > 2)
                    {
                        sb.Remove(0, 1);
                        sb.Remove(sb.Length - 1, 1);
                    }
                    data = sb.ToString();
                    break;
            }

            return data;
        }


        /// <summary>
        /// Turns a property's string value into a typed value plus data-type code. Properties not
        /// listed, and OUTPUT_UNITS and EVENT_PARAMETERS, get a null Value and DataType 0. Present
        /// values depend on the object type: analog gives float, binary enumerated, multistate
        /// unsigned; any other type throws NotImplementedException.
        /// </summary>
        internal static BacDocPropertyData ToBacDocObjectType(IPropertyData propertyData)
        {
            BacDocPropertyData data = new BacDocPropertyData();

            int propId = propertyData.PropertyId;
            BACnetObjectTypes objType = (BACnetObjectTypes)BACnetUtility.GetObjTypeFromObjIdentifier(propertyData.ObjectId);
            string valueToConvert;

            switch (propId)
            {
                case (int)BACnetPropIdentifier.COV_INCREMENT:
                    try
                    {
                        // float.Parse uses the current culture, so "1.5" fails where the decimal
                        // separator is a comma; a parse failure stores 0.
                        data.Value = float.Parse(propertyData.Value);
                    }
                    catch (Exception)
                    {
                        data.Value = 0;
                    }
                    data.DataType = (int)BACnetDataType.BACNET_FLOAT;
                    break;
                case (int)BACnetPropIdentifier.OUT_OF_SERVICE:
                case (int)BACnetPropIdentifier.POLARITY:
                    valueToConvert = (propertyData.Value);
                    // Expects the "0"/"1" form: "0" gives false and any other integer gives true;
                    // non-numeric text throws FormatException out of the method.
                    int i = Convert.ToInt32(valueToConvert);
                    data.Value = Convert.ToBoolean(i);
                    data.DataType = (int)BACnetDataType.BACNET_BOOLEAN;
                    break;
                case (int)BACnetPropIdentifier.PRESENT_VALUE:

                    if (objType == BACnetObjectTypes.AI ||
                        objType == BACnetObjectTypes.AO ||
                        objType == BACnetObjectTypes.AV)
                    {
                        // The comparison uses the current culture's NaN text, so only that exact
                        // spelling maps to INVALID_FLOAT.
                        if (propertyData.Value.CompareTo(float.NaN.ToString()) == 0)
                        {
                            data.Value = INVALID_FLOAT;
                        }
                        else
                        {
                            try
                            {
                                data.Value = float.Parse(propertyData.Value);
                            }
                            catch (Exception e)
                            {
                                data.Value = 0;
                            }
                        }
                        data.DataType = (int)BACnetDataType.BACNET_FLOAT;
                    }
                    else
                        if (objType == BACnetObjectTypes.BI ||
                            objType == BACnetObjectTypes.BO ||
                            objType == BACnetObjectTypes.BV)
                        {
                            try
                            {
                                // Binary states are sent as an unsigned enumeration; negative or
                                // non-numeric text falls back to 0.
                                data.Value = Convert.ToUInt32(propertyData.Value);
                            }
                            catch (Exception)
                            {
                                data.Value = 0;
                            }
                            data.DataType = (int)BACnetDataType.BACNET_ENUMERATED;
                        }
                        else
                            if (objType == BACnetObjectTypes.MSI ||
                                objType == BACnetObjectTypes.MSO ||
                                objType == BACnetObjectTypes.MSV)
                            {
                                try
                                {
                                    data.Value = Convert.ToUInt32(propertyData.Value);
                                }
                                catch (Exception)
                                {
                                    data.Value = 0;
                                }
                                data.DataType = (int)BACnetDataType.BACNET_UNSIGNED_INT;
                            }
                            else
                                throw new NotImplementedException("ToBacDocObjectType::PresentValue");
                    break;
                case (int)BACnetPropIdentifier.MAX_INFO_FRAMES:
                case (int)BACnetPropIdentifier.MAX_MASTER:
                    // No try/catch here, so negative or non-numeric text throws OverflowException
                    // or FormatException to the caller.
                    data.Value = Convert.ToUInt32(propertyData.Value);
                    data.DataType = (int)BACnetDataType.BACNET_UNSIGNED_INT;
                    break;
                case (int)BACnetPropIdentifier.PULSERATE:
                    data.Value = Convert.ToUInt32(propertyData.Value);
                    data.DataType = (int)BACnetDataType.BACNET_ENUMERATED;
                    break;
                case (int)BACnetPropIdentifier.DESCRIPTION:
                case (int)BACnetPropIdentifier.LOCATION:
                    data.Value = propertyData.Value;
                    data.DataType = (int)BACnetDataType.BACNET_CHARACTER_STRING;
                    break;
                case (int)BACnetPropIdentifier.OUTPUT_UNITS:
                case (int)BACnetPropIdentifier.EVENT_PARAMETERS:
                default:
                    break;
            }

            // A relinquish request replaces whatever data type was chosen with 0, leaving Value as
            // parsed.
            if (propertyData.Relinquish)
                data.DataType = 0;


            return data;
        }

        /// <summary>
        /// Returns ObjectId of each item in list order, so index k lines up with the arrays from
        /// MakePropsIdArray and MakeArrayIdsArray.
        /// </summary>
        public static int[] MakeObjectsIdArray(IList<IPropertyData> listData)
        {
            List<int> lstObjId = new List<int>();
            foreach (IPropertyData item in listData)
            {
                lstObjId.Add(item.ObjectId);
            }
            return lstObjId.ToArray();
        }

        public static int[] MakePropsIdArray(IList<IPropertyData> listData)
        {
            List<int> lstPropId = new List<int>();
            foreach (IPropertyData item in listData)
            {
                lstPropId.Add(item.PropertyId);
            }
            return lstPropId.ToArray();
        }
        /// <summary>
        /// Collects ArrayIndex, including -1 for a whole-array read, aligned by position with the
        /// object and property arrays.
        /// </summary>
        public static int[] MakeArrayIdsArray(IList<IPropertyData> listData)
        {
            List<int> lstPropId = new List<int>();
            foreach (IPropertyData item in listData)
            {
                lstPropId.Add(item.ArrayIndex);
            }
            return lstPropId.ToArray();
        }
    }

    /// <summary>
    /// Value plus numeric BACnetDataType code produced by ToBacDocObjectType; DataType 0 is the
    /// code left for unhandled properties and relinquish.
    /// </summary>
    internal class BacDocPropertyData
    {
        private int _dataType;
        private Object _pValue;

        public int DataType
        {
            get { return _dataType; }
            set { _dataType = value; }
        }

        public Object Value
        {
            get { return _pValue; }
            set { _pValue = value; }
        }
    }
}
