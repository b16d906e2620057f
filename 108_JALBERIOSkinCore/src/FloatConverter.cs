/*
 * Converts float property values to and from display text with units. Both directions take the
 * unit's UnitsAttribute from EditableUnit.GetInfos on the descriptor context. With that attribute,
 * a value shows as the number rounded to Decimals places followed by Units, and NaN shows as the
 * word Invalid. Parsing reverses this: Invalid gives NaN, and the text before the units suffix is
 * read with the current culture.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace JALBERIO.Skin.Core
{
    public class FloatConverter : TypeConverter
    {
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (context != null)
            {
                if (value == null)
                {
                    // With a context, a null value shows as three asterisks instead of going to
                    // the base converter.
                    return "***";
                }

                EditableUnit unit = context.Instance as EditableUnit;
                UnitsAttribute unitInfo = unit.GetInfos(context);
                float temp = (float)value;
                if (unitInfo != null)
                {
                    if (float.IsNaN(temp))
                    {
                        return "Invalid";
                    }
                    else
                    {
                        // Example: Decimals 2 gives format 0.00, so 3.14159 with Units V becomes
                        // "3.14 V", using the current culture's decimal separator.
                        string format = GetFormatString(unitInfo.Decimals);
                        return string.Format("{0} {1}", temp.ToString(format), unitInfo.Units);
                    }
                }
            }
            // Without a context or unit info, the base TypeConverter formats the value.
            return base.ConvertTo(context, culture, value, destinationType);
        }


        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (sourceType == typeof(string))
            {
                return true;
            }
            else
            {
                return base.CanConvertFrom(context, sourceType);
            }
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, Object value)
        {
            string unitName = null;
            // Get original value!
            string input = value.ToString();

            EditableUnit unit = context.Instance as EditableUnit;
            UnitsAttribute attr = unit.GetInfos(context);
            if (attr != null)
            {
                unitName = attr.Units;


                // The exact word Invalid maps back to NaN, matching what ConvertTo writes.
                if (input == "Invalid")
                {
                    return float.NaN;
                }


                // Everything from the first occurrence of the units text onward is dropped. For
                // example, "3.14 V" with Units V leaves "3.14 ", which Float style parsing accepts
                // with its trailing space.
                int index = input.IndexOf(unitName);
                if (index == -1)
                {
                    return GetValue(input);
                }
                else
                {
                    string result = input.Substring(0, index);
                    return GetValue(result);
                }
            }
            return base.ConvertFrom(context, culture, value);
        }

        /// <summary>
        /// Parses with the current culture and narrows the double to float; text that does not
        /// parse throws InvalidCastException rather than returning a default.
        /// </summary>
        public static float GetValue(string value)
        {
            double temp;
            if (double.TryParse(value, System.Globalization.NumberStyles.Float, CultureInfo.CurrentCulture, out temp))
            {
                return (float)temp;
            }
            else
            {
                throw new InvalidCastException("Typed value is not in a correct format.");
            }
        }

        /// <summary>
        /// Builds a custom numeric format: 0 decimals gives "0", and 3 gives "0.000".
        /// </summary>
        public static string GetFormatString(int decimals)
        {
            if (decimals == 0)
            {
                return "0";
            }
            return "0." + new string('0', decimals);
        }
    }
}
