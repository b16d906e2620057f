/*
 * Holds a network number and a MAC byte and can fill both from one comma-separated string, using
 * reflection and TypesUtility.GetValue.
 */
using System;
using System.Reflection;

using JALBERIO.BACnet.Core;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class BACnetAddress
    {
        private UInt16 _Network_Number;
        private Byte _MAC_Address;

        /// <summary>
        /// Words are paired by position with the properties in the order GetProperties returns
        /// them, so "5,12" sets 5 and 12. Too few words, or a value that doesn't fit such as
        /// "5,300", is caught and gives false, and properties assigned before the failure keep
        /// their new values.
        /// </summary>
        public Boolean Deserialize(String str)
        {
            Boolean rVal = true;
            // Split runs before the try, so a null string throws instead of returning false.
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
                rVal = false;
            }
            return rVal;
        }

        public virtual UInt16 Network_Number
        {
            get { return this._Network_Number; }
            set { this._Network_Number = value; }
        }

        public virtual Byte MAC_Address
        {
            get { return this._MAC_Address; }
            set { this._MAC_Address = value; }
        }
    }
}
