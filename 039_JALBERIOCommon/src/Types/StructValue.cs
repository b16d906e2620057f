/*
 * Holds a struct's field values in field order in a Values list. Its text forms, from both
 * Serialize and ToString, come from that list.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A value of a struct type: one value per field, in field order.
    /// </summary>
    [Serializable]
    public class StructValue : Value, IStructValue
    {
        Values _fields;

        internal StructValue(IType type, IEnumerable<IValue> fields)
            : base(type)
        {
            _fields = new Values(fields);
        }

        internal StructValue(IType type, IEnumerable<IValue> fields, bool invalid, bool def)
            : base(type, invalid, def)
        {
            // The invalid and default flags go to the base Value; the fields are stored the same
            // way as in the plain constructor.
            _fields = new Values(fields);
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IValue> Fields
        {
            get { return _fields; }
        }

        public override string Serialize()
        {
            return _fields.Serialize();
        }

        public override string ToString()
        {
            return _fields.ToString();
        }
    }
}
