/*
 * An entry state for a page, kept as a name/value couple whose integer value also serves as its
 * Id.
 */
using System;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Displays.Pages
{
    [Serializable]
    public class PageEntryState : NameValueCouple<int, string>, IState
    {
        /// <summary>
        /// The base constructor takes the name first and then the id.
        /// </summary>
        internal PageEntryState(int id, string name) : base(name, id)
        {
        }

        public int Id
        {
            get
            {
                return base.Value;
            }
        }
    }
}
