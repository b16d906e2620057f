/*
 * Presents a whole contact as a string source. The key is the parent key passed in, and the source
 * type is always ePropertyType.NONE. The length is taken once from the contact's type and cached.
 */
using System;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    internal class ContactStringSource : IStringSource
    {
        IContact _source;
        string _name;
        string _parentKey;
        int _length;

        internal ContactStringSource(IContact source, string name, string parentKey)
        {
            _source = source;

            // A null name falls back to the contact's own Name. Any other value, including an
            // empty string, is kept as given.
            if (name == null)
            {
                _name = _source.Name;
            }
            else
            {
                _name = name;
            }

            _parentKey = parentKey;

            _length = _source.Type.Length;
        }

        #region IStringSource Members

        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Key returns the parent key, not a key of the contact itself.
        /// </summary>
        public string Key
        {
            get { return _parentKey; }
        }

        public JALBERIO.Common.Types.ePropertyType SourceType
        {
            get { return ePropertyType.NONE; }
        }

        public int Length
        {
            get { return _length; }
        }

        #endregion
    }
}
