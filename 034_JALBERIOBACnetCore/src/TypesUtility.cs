/*
 * Offers two static helpers. One builds the path of BACnetConfiguration.xml beside the executing
 * assembly. The other turns text into a value of a named primitive type and is called per word by
 * the Deserialize methods of the address, date, time and status-flag classes.
 */
using System;
using IO = System.IO;

namespace JALBERIO.BACnet.Core
{
    public class TypesUtility
    {
        #region Initialize a type object
        /// <summary>
        /// Get File Path of the Configuration file. It should reside in the bin folder.
        /// </summary>
        /// <returns></returns>
        public static String GetConfigurationFilePath()
        {
            // Location is the assembly file path, and everything before its last backslash is the
            // folder. The path must contain a backslash, because Substring(0, -1) would throw
            // otherwise.
            String path = System.Reflection.Assembly.GetExecutingAssembly().Location;
            int lastSlash = path.LastIndexOf("\\");
            String folder = path.Substring(0, lastSlash);
            return IO.Path.Combine(folder, "BACnetConfiguration.xml");
        }

        //Convert a string into a value of the given type.
        public static Object GetValue(System.Type type, String val)
        {
            Object obj = null;
            String typeString = type.ToString();
            // Only the part after the last dot is matched, so System.UInt16 selects the UInt16
            // case.
            String[] temp = typeString.ToString().Split(new Char[] { '.' });

            if (temp.Length > 1)
                typeString = temp[temp.Length - 1];
            switch (typeString)
            {
                case "Boolean":
                    // "0", "false" (in any case) and an empty string give false; any other text
                    // counts as true.
                    obj = val != "0" && !String.IsNullOrEmpty(val) && !String.Equals(val, Boolean.FalseString, StringComparison.OrdinalIgnoreCase);
                    break;
                // The Convert calls throw FormatException or OverflowException on bad text, for
                // example Convert.ToByte("300"); the Deserialize methods catch these and return
                // false.
                case "Int64":
                    obj = Convert.ToInt64(val);
                    break;
                case "Int32":
                    obj = Convert.ToInt32(val);
                    break;
                // Decimal, Single and Double are parsed with the current culture, so the accepted
                // decimal separator depends on it.
                case "Decimal":
                    obj = Convert.ToDecimal(val);
                    break;
                case "Int16":
                    obj = Convert.ToInt16(val);
                    break;
                case "SByte":
                    obj = Convert.ToSByte(val);
                    break;
                case "UInt64":
                    obj = Convert.ToUInt64(val);
                    break;
                case "UInt32":
                    obj = Convert.ToUInt32(val);
                    break;
                case "UInt16":
                    obj = Convert.ToUInt16(val);
                    break;
                case "Byte":
                    obj = Convert.ToByte(val);
                    break;
                case "Single":
                    obj = Convert.ToSingle(val);
                    break;
                case "Double":
                    obj = Convert.ToDouble(val);
                    break;
                // Any other type, String included, gets the text back unchanged.
                default:
                    obj = val;
                    break;
            }
            return obj;
        }
        #endregion
    }
}
