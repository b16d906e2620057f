/*
 * Holds one text value; ValueAsString, Serialize and ToString all return the stored text
 * unchanged.
 */
using System;

namespace JALBERIO.Common.Types
{
    [Serializable]
    public class TextValue : Value, ITextValue
    {
        string _text;

        internal TextValue(IType type, string text)
            : base(type)
        {
            _text = text;
        }

        /// <summary>
        /// The invalid and default flags go to the base Value.
        /// </summary>
        internal TextValue(IType type, string text, bool invalid, bool def)
            : base(type, invalid, def)
        {
            _text = text;
        }

        public string ValueAsString
        {
            get { return _text; }
        }

        public override string Serialize()
        {
            return _text;
        }

        public override string ToString()
        {
            return _text;
        }
    }
}
