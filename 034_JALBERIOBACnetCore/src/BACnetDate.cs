using System;
using System.Reflection;

using JALBERIO.BACnet.Core;

namespace JALBERIO.BACnet.Core
{
    /// <summary>
    /// Implements that internal class, BACnetDate.
    /// </summary>
    [Serializable()]
    public class BACnetDate
    {
        /// <summary>
        /// The year is stored as an offset from 1900 in a byte, which covers the years 1900 to
        /// 2155.
        /// </summary>
        private Byte _YearMinus1900;
        private Byte _Month;
        private Byte _DayOfTheMonth;
        private Byte _DayOfTheWeek;

        /// <summary>
        /// Deserialize a delimited string and assign its values to the Class properties.
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public Boolean Deserialize(String str)
        {
            Boolean rVal = true;
            // The text gives year offset, month, day of the month and day of the week in that
            // order, for example "108,5,17,6"; extra fields are ignored.
            String[] words = str.Split(new Char[] { ',' });
            try
            {
                PropertyInfo[] p = this.GetType().GetProperties();
                for (int i = 0; i < p.Length; ++i)
                {
                    // Each field goes through Convert.ToByte, so values outside 0 to 255 or
                    // anything that is not a number throw.
                    Object obj = TypesUtility.GetValue(p[i].PropertyType, words[i]);
                    p[i].SetValue(this, obj, null);
                }
            }
            catch
            {
                // A short or invalid input returns false and can leave the date partly updated.
                rVal = false;
            }
            return rVal;
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Byte YearMinus1900
        {
            get { return this._YearMinus1900; }
            set { this._YearMinus1900 = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Byte Month
        {
            get { return this._Month; }
            set { this._Month = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Byte DayOfTheMonth
        {
            get { return this._DayOfTheMonth; }
            set { this._DayOfTheMonth = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Byte DayOfTheWeek
        {
            get { return this._DayOfTheWeek; }
            set { this._DayOfTheWeek = value; }
        }
    }
}
