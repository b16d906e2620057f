/*
 * Presents a contact property as a string source. Name and key are the strings passed in, and the
 * source type is read from the property on each access. The length is read from the property's
 * type once in the constructor and cached as an int, so later reads return that stored number.
 */
using System;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    internal class ContactPropertyStringSource : IStringSource
    {
        IContactProperty _source;
        string _name;
        string _key;
        int _length;

        internal ContactPropertyStringSource(IContactProperty source, string name, string key)
        {
            _source = source;
            _name = name;
            _key = key;

            // Reads the source's Type here, so source and its Type must be non-null when the
            // object is built.
            _length = _source.Type.Length;
        }

        #region IStringSource Members

        public string Name
        {
            get { return _name; }
        }

        public string Key
        {
            get { return _key; }
        }

        public JALBERIO.Common.Types.ePropertyType SourceType
        {
            get { return _source.PropertyType; }
        }

        public int Length
        {
            get { return _length; }
        }

        #endregion
    }
}
