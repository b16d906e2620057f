/*
 * Static helpers for byte-order and bit-rotation arithmetic, culture-aware decimal text, tolerance
 * comparison of doubles, and building or serializing item values through their IType. The binary
 * paths wrap the item's ITypeEx serializer around a MemoryStream.
 */
using System;
using System.Globalization;
using System.IO;

using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
	public class Converter
	{
		/// <summary>
		/// Holds 2^i at index i; BitW[31] is 1&lt;&lt;31, which wraps to int.MinValue.
		/// </summary>
		public static readonly int[] BitW;

		static Converter()
		{
			BitW = new int[32];
			BitW[0] = 1;
			for (int i = 1; i < BitW.Length; i++)
				BitW[i] = BitW[i - 1] << 1;
		}

		public static string FixDecimal(string val)
		{
			string separator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;

			string strRet = val;

			bool badComma = (val.IndexOf(",") != 0);
			bool badPeriod = (val.IndexOf(".") != 0);

			switch(separator)
			{
				case ".":
					if(badComma)
						strRet = val.Replace(",", ".");
					break;

				case ",":
					if(badComma)
						strRet = val.Replace(".", ",");
					break;
			}


			return strRet;
		}

		public static byte[] LittleToBigEndian(int val)
		{
			byte[] bytes = new byte[4];
			// Writes the least significant byte first, e.g. 0x01020304 gives {0x04, 0x03, 0x02,
			// 0x01}.
			for (int i = 0; i < 4; i++)
				bytes[i] = (byte)(val >> i*8);
			return bytes;
		}

		public static int BigToLittleEndian(byte[] bytes)
		{
			int val = 0;
			// Reads bytes[0] as least significant, so it inverts LittleToBigEndian for four-byte
			// arrays.
			for (int i = 0; i < bytes.Length; i++)
				val += bytes[i] << i*8;
			return val;
		}

		public static int ROL(int val, int places)
		{
			// Places 0 gives a 32-bit shift, which C# masks to 0, so val comes back unchanged;
			// ROL(0x80000001, 1) is 3.
			return (val << places) | (int)((uint)val >> (32 - places));
		}
		
		public static int ROR(int val, int places)
		{
			return (int)((uint)val >> places) | (val << (32 - places));
		}

		public static IValue GetValue(IType varType, string val)
		{
			IValue theVal;

			if (varType is EnumType)
			{
				string strVal = val;
				int idx = val.IndexOf(",");
				// When a comma follows the first character, only the text between the first
				// character and the comma is parsed, so "(3,On)" yields 3.
				if(idx>0)
					strVal = val.Substring(1, idx - 1);

				theVal = varType.CreateValue(Int32.Parse(strVal));
			}
			else
				if(varType is StructType)
					theVal = varType.CreateValue(val);
				else
					theVal = varType.CreateValue(val);

			return theVal;
		}

		public static IValue GetInvalid(IType varType)
		{
			IValue val = null;

			// Returns null when the type defines no invalid value.
			if (varType.HasInvalid)
				val = varType.Invalid;

			return val;
		}

        public static void RawToValue(IItem item, byte[] arr)
        {
            ITypeEx itemType = (ITypeEx)item.Type;
		    MemoryStream ms = new MemoryStream(arr);

            item.Value = itemType.Deserialize(ms, SerializedFormat.Binary); 
        }

        public static byte[] ValuetoRaw(IItem item, bool reverse)
        {
            ITypeEx itemType = (ITypeEx)item.Type;

            MemoryStream ms = new MemoryStream();
            itemType.Serialize(ms, item.Value, SerializedFormat.Binary);
            byte[] arr = ms.ToArray();

            if (!reverse)   // Default is BigEndian. Do the out reverse
                Array.Reverse(arr, 0, arr.Length);

            return arr;

        }

        /// <summary>
        /// The tolerance is inclusive, while DoubleGreater and DoubleLess need a gap above e: 1.05
        /// against 1 with e 0.1 is equal but neither greater nor less.
        /// </summary>
        public static Boolean DoubleEquals(double x, double y, double e)
        {
            double d = x - y;
            return Math.Abs(d) <= e;
        }

        public static Boolean DoubleGreater(double x, double y, double e)
        {
            return x > y + e;
        }

        public static Boolean DoubleLess(double x, double y, double e)
        {
            return x < y - e;
        }
    }
}
