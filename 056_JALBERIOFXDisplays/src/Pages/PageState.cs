/*
 * A named integer page state that prints as its name. Clone builds a new PageState with the same
 * name and value through the private copy constructor.
 */
using System;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Pages
{
    [Serializable]
    internal class PageState : NameValueCouple<int, string>, IState, ICloneable
    {
        private PageState(PageState ps) : base (ps.Name, ps.Value) { }
        internal PageState(string name, int value) : base(name, value)
        {
        }

        #region ICloneable Members

        public override string ToString()
        {
            return Name;
        }

        public object Clone()
        {
            return new PageState(this);
        }

        #endregion
    }
}
