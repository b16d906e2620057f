/*
 * Holds a profile's skin items in the order they were added. Items can be added only from inside
 * the assembly, and callers read them through a read-only wrapper over the same list.
 */
using System.Collections.Generic;
using JALBERIO.Common.Skin;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Profiles.Skin
{
    public class SkinProfile : ISkinProfile
    {
        #region data members
        private List<ISkinItem> _skins;

        #endregion data members

        #region constructors

        internal SkinProfile()
        {
            _skins = new List<ISkinItem>();
        }
        #endregion constructors

        #region internal methods

        internal void AddItem(ISkinItem si)
        {
            _skins.Add(si);
        }

        #endregion internal methods

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<ISkinItem> SkinItems
        {
            get { return new ReadOnlyList<ISkinItem>(_skins); }
        }
    }
}
