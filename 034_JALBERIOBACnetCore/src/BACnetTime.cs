using System;
using System.Reflection;

using JALBERIO.BACnet.Core;

namespace JALBERIO.BACnet.Core
{
    /// <summary>
    /// Implements the Class object, BACnetTime.
    /// </summary>
    [Serializable()]
    public class BACnetTime
    {
        /// <summary>
        /// Time of day in four byte fields, down to hundredths of a second.
        /// </summary>
        private Byte _Hour;
        private Byte _Minute;
        private Byte _Second;
        private Byte _Hundredths;

        /// <summary>
        /// Deserialize a delimited string and assign its values to the Class properties.
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public Boolean Deserialize(String str)
        {
            Boolean rVal = true;
            // The fields are hour, minute, second and hundredths, for example "13,45,30,50"; no
            // range check is made past byte limits.
            String[] words = str.Split(new Char[] { ',' });
            try
            {
                PropertyInfo[] p = this.GetType().GetProperties();
                for (int i = 0; i < p.Length; ++i)
                {
                    Object obj = TypesUtility.GetValue(p[i].PropertyType, words[i]);
                    p[i].SetValue(this, obj, null);
                }
            }
            catch
            {
                // Any failure returns false; earlier fields may already have changed.
                rVal = false;
            }
            return rVal;
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Byte Hour
        {
            get { return this._Hour; }
            set { this._Hour = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Byte Minute
        {
            get { return this._Minute; }
            set { this._Minute = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Byte Second
        {
            get { return this._Second; }
            set { this._Second = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual Byte Hundredths
        {
            get { return this._Hundredths; }
            set { this._Hundredths = value; }
        }
    }
}
