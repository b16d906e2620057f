/*
 * Converts values between driver data and text. FromBooleanArray turns an array into a string of 0
 * and 1 digits. ToBACnetObjectIdentifier splits a short text such as AI12 into a type abbreviation
 * and an instance number and passes them to BACnetUtility.MakeObjIdentifier. ToString wraps
 * Convert.ToString.
 */
using System;
using System.Text;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    internal static class BACnetConverter
    {
        public static string FromBooleanArray(object pValue)
        {
            // pValue must be an Array, and each element goes through Convert.ToBoolean, so {true,
            // false, true} gives '101'.
            Array a = (Array)pValue;
            StringBuilder sb = new StringBuilder(a.Length);
            for (int i = 0; i < a.Length; i++)
            {
                if (Convert.ToBoolean(a.GetValue(i)))
                {
                    sb.Append(1);
                }
                else
                {
                    sb.Append(0);
                }
            }
            return sb.ToString();
        }
        
        public static int ToBACnetObjectIdentifier(string value)
        {
            int     t       = 0;
            string  typeName = string.Empty;
            string  instance = string.Empty;

            try
            {
                // Digits anywhere build the instance and all other characters build the type, so
                // 'AI12' gives AI and 12, and 'B1I2' gives BI and 12.
                for (int i = 0; i < value.Length; i++)
                {
                    char c = value[i];
                    if (char.IsDigit(c))
                    {
                        instance = instance+c;
                    }
                    else
                    {
                        typeName = typeName+c;
                    }
                }
                // Upper-casing makes the match case-insensitive; for example, 'av3' maps to type 2
                // with instance 3.
                typeName = typeName.ToUpper();
                // Each known abbreviation maps to a fixed type number; any other text, including
                // an empty type, falls through to 1000.
                if      (typeName.CompareTo("DE") == 0) { t=  8 ; }
                else if (typeName.CompareTo("AI") == 0) { t=  0 ; }
                else if (typeName.CompareTo("AO") == 0) { t=  1 ; }
                else if (typeName.CompareTo("AV") == 0) { t=  2 ; }
                else if (typeName.CompareTo("BI") == 0) { t=  3 ; }
                else if (typeName.CompareTo("BO") == 0) { t=  4 ; }
                else if (typeName.CompareTo("BV") == 0) { t=  5 ; }
                else if (typeName.CompareTo("MSV") == 0) { t= 19; }
                else if (typeName.CompareTo("MSI") == 0) { t= 13; }
                else if (typeName.CompareTo("MSO") == 0) { t= 14; }
                else if (typeName.CompareTo("NC") == 0) { t= 15; }
                else if (typeName.CompareTo("EE") == 0) { t=  9; }
                else if (typeName.CompareTo("CAL") == 0) { t= 6; }
                else if (typeName.CompareTo("TR") == 0) { t= 20; }
                else if (typeName.CompareTo("SC") == 0) { t= 17; }
                else if (typeName.CompareTo("FI") == 0) { t= 10; }
                else { t = 1000; /*vendor type*/}
            }
            catch (Exception)
            {
                // Reached when the loop throws, for example on a null string; type 0 and instance
                // 0 are then used.
                t          = 0;// default as Analog Input
                instance   = "0";
            }
            // The instance conversion sits outside the try, so text with no digits, such as 'AI',
            // passes an empty string to Convert.ToInt32, which throws FormatException to the
            // caller.
            return BACnetUtility.MakeObjIdentifier(t, Convert.ToInt32(instance));
        }        
        
        public static string ToString(object pValue)
        {
            // A null value gives an empty string.
            return Convert.ToString(pValue);
        }
    }
}
