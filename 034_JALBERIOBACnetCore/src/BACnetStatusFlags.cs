/*
 * Holds four status booleans and fills them from a comma-separated string, converting each word
 * with the Boolean rule in TypesUtility.GetValue.
 */
using System;
using System.Reflection;

using JALBERIO.BACnet.Core;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class BACnetStatusFlags
    {
        private bool _InAlarm;
        private bool _Fault;
        private bool _Overridden;
        private bool _OutOfService;

        /// <summary>
        /// For "1,0,false,TRUE" the words go by position to the properties as GetProperties lists
        /// them, giving true, false, false, true. GetValue never throws for Boolean, so the method
        /// returns false only when the string has fewer than four words.
        /// </summary>
        public Boolean Deserialize(String str)
        {
            Boolean rVal = true;
            // This split is outside the try, so a null string throws rather than giving false.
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

        public virtual bool InAlarm
        {
            get { return this._InAlarm; }
            set { this._InAlarm = value; }
        }

        public virtual bool Fault
        {
            get { return this._Fault; }
            set { this._Fault = value; }
        }

        public virtual bool Overridden
        {
            get { return this._Overridden; }
            set { this._Overridden = value; }
        }

        public virtual bool OutOfService
        {
            get { return this._OutOfService; }
            set { this._OutOfService = value; }
        }
    }

}
