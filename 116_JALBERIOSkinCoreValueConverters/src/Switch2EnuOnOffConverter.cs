/*
 * Converts a two-field struct item, a numeric field then an enumerated state, to and from one code
 * of 0, 1 or 2. The getter reads both fields into the shared mData pair and reduces them with
 * ToValue. The setter expands a code into mData with FromValue and writes a rebuilt struct value
 * to the item.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Skin.Core.ValueConverters;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;
using System;

namespace JALBERIO.Skin.Core.ValueConverters
{
    /// <summary>
    /// Class to Handle conversion of a Enumerated with two values into a
    /// Value for Switch2enu_on_off CPNVT.
    /// </summary>
    public class Switch2EnuOnOffConverter : ValueConverterBase
    {
        /// <summary>
        /// Index 0 holds the numeric field and index 1 holds the state.
        /// </summary>
        private int[] mData = new int[2];

        public Switch2EnuOnOffConverter()
            : base()
        {
            EnumsList.Add("0", "OFF");
            EnumsList.Add("1", "ON");
            EnumsList.Add("2", "INVALID");
        }

        public override Object Value
        {
            get
            {
                IFieldItems fields = GetFields();
                if (fields.Count == 2) // Extract value.
                {
                    mData[0] = (int)((fields[0].Value) as INumericValue).ToNumeric();
                    mData[1] = ((fields[1].Value) as IEnumValue).ToState().Value;
                    return ToValue();
                }
                else throw new TypeLoadException("Switch2enu_on_off: Provider returned an item that has an invalid number of fields.");
            }
            set {
                IStructItem item = Item as IStructItem;
				IFieldItems fields = GetFields();
                // Fills mData before the field values below are created from it.
                FromValue(Convert.ToInt32(value));
                IValue[] IV = new IValue[] { fields[0].Type.CreateValue(mData[0]), fields[1].Type.CreateValue(mData[1])};
                IValue Val = (item.Type as IStructType).CreateValue(IV);
                item.Value = Val;
            }
        }

        private object ToValue ()
        {
            // State 0 gives 0 whatever the number is. State 1 gives 1 only when the number is at
            // least 1, so (0,1) gives 0 and (100,1) gives 1. Every other pair gives 2.
            if (mData[1] == 0) return (int) 0;
            else if (mData[1] == 1 && mData[0] == 0) return (int) 0;
            else if (mData[1] == 1 && mData[0] >= 1) return (int) 1;
            else if (mData[1] >= 2) return (int) 2;
            else return (int) 2;
        }

        private void FromValue (Int32 value)
        {
            // Codes above 2 throw ArgumentException here, but negative codes reach the default
            // case below.
            if (value > 2) throw new ArgumentException("Value is not valid for snvt2enu_on_off");
            switch(value)
            {
                case 0:
                    mData[0] = 0x00;
                    mData[1] = 0x00;
                    break;
                case 1:
                    // Numeric 0x64 (100) with state 1 reads back as 1 through ToValue.
                    mData[0] = 0x64;
                    mData[1] = 0x01;
                    break;
                case 2:
                    mData[0] = 0x00;
                    // State 0xFF is 2 or more, so ToValue reads it back as 2.
                    mData[1] = 0xFF;
                    break;
                default: throw new ArgumentOutOfRangeException(string.Format("{0} is not an admitted value (0-2)", value));
            }
        }
    }
}
