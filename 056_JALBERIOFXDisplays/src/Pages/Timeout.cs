/*
 * A named timeout whose integer value is also its Id, carrying a flag for whether it is the
 * default. PagesInfo finds timeouts by this Id and by nearest value.
 */
using System;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Types;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Displays.Pages
{
    [Serializable]
    public class Timeout : NameValueCouple<int, string>, ITimeout
    {
        private bool _isDefault;

        internal Timeout(string name, int value, bool isDefault) : base(name, value)
        {
            _isDefault = isDefault;
        }

        public bool IsDefault
        {
            get
            {
                return _isDefault;
            }
        }

        public int Id
        {
            get
            {
                return this.Value;
            }
        }        
    }
}
