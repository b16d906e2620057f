/*
 * Defines a composite type whose values hold one value per field, and turns those values to and
 * from text and byte streams. Values built from a field list, an array value, text or a stream all
 * go through CreateValue(IEnumerable). That method requires exactly one value per field before it
 * wraps them in a StructValue. Serialize and Deserialize walk the fields in order and hand each
 * one to its own field type, so the byte layout is the fields' layouts written one after another.
 */
using System;
using System.Collections.Generic;
using System.IO;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A struct type: an ordered list of field types. Values hold one value per field and
    /// travel as the fields one after the other.
    /// </summary>
    [Serializable]
    public class StructType : Type, IStructType
    {
        /// <summary>
        /// Field types in layout order; every other member matches values to fields by this order.
        /// </summary>
        Types _fields;

        internal StructType(string id, string typeName, string name, byte factor, byte N2Region, short size,
            IStructValue invalidValue, IStructValue defaultValue, Types fields)
            : base(id, typeName, name, factor, N2Region, size, invalidValue, defaultValue)
        {
            _fields = fields;
        }

        /// <summary>
        /// A struct whose fields all come from the same type is laid out as an array of it.
        /// </summary>
        public bool IsArray
        {
            get
            {
                // A struct with one field or none never counts as an array.
                if (_fields.Count < 2)
                    return false;
                // Fields match on the part of the ID before '&', so IDs "A&1" and "A&2" both
                // become "A" and count as the same element type.
                string elementID = pBaseID(_fields[0].ID);
                foreach (IType field in _fields)
                {
                    if (pBaseID(field.ID) != elementID)
                        return false;
                }
                return true;
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IType> Fields
        {
            get { return _fields; }
        }

        /// <summary>
        /// One value is needed for each field, in field order.
        /// </summary>
        public IStructValue CreateValue(IEnumerable<IValue> val)
        {
            List<IValue> values = new List<IValue>(val);
            // Too few or too many values throw TypesException; for example, 2 values for a 3-field
            // struct fail here.
            if (values.Count != _fields.Count)
                throw new TypesException("The struct " + Name + " has " + _fields.Count + " fields, not " + values.Count + ".");
            return new StructValue(this, values);
        }

        public IStructValue CreateValue(IValue[] values)
        {
            return CreateValue((IEnumerable<IValue>)values);
        }

        public IStructValue CreateValue(IArrayValue value)
        {
            List<IValue> values = new List<IValue>();
            foreach (IValue v in value)
                values.Add(v);
            return CreateValue(values);
        }

        /// <summary>
        /// Takes the field values (any list of IValue, such as an IValues), or text
        /// "{v1 v2 ...}" with one entry per field as the value's ToString writes it.
        /// </summary>
        protected internal override IValue create(object parms)
        {
            List<IValue> values = new List<IValue>();
            if (parms is string)
            {
                List<string> texts = ArrayType.SplitValues((string)parms);
                // Text entries past the field count are dropped. Too few entries leave the list
                // short, so CreateValue then throws; for example, 2 entries for 3 fields.
                for (int i = 0; i < texts.Count && i < _fields.Count; i++)
                    values.Add(_fields[i].CreateValue(texts[i]));
                return CreateValue(values);
            }
            // Each element must be an IValue, or the cast throws InvalidCastException.
            if (parms is System.Collections.IEnumerable)
            {
                foreach (object value in (System.Collections.IEnumerable)parms)
                    values.Add((IValue)value);
                return CreateValue(values);
            }
            throw new TypesException("The parameter of CreateValue is not compatible with IStructValue.");
        }

        protected internal override IValue DoCreateDefaultValue()
        {
            List<IValue> values = new List<IValue>();
            // Built from each field's default, so the count matches the fields without a check.
            foreach (IType field in _fields)
                values.Add(field.GetDefault());
            return new StructValue(this, values);
        }

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode)
        {
            Serialize(outputStream, val, mode, false);
        }

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, bool reverse)
        {
            // A missing value is written as the invalid value when the type has one, otherwise as
            // the default.
            if (val == null)
                val = HasInvalid ? GetInvalid() : GetDefault();
            IStructValue structValue = (IStructValue)val;
            // Each field writes itself in turn with the same mode and reverse flag; each field
            // type must implement ITypeEx for the cast.
            for (int i = 0; i < _fields.Count; i++)
                ((ITypeEx)_fields[i]).Serialize(outputStream, structValue.Fields[i], mode, reverse);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode)
        {
            return Deserialize(inputStream, mode, false);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode, bool reverse)
        {
            List<IValue> values = new List<IValue>();
            // Reads the fields back in the same order Serialize wrote them.
            foreach (IType field in _fields)
                values.Add(((ITypeEx)field).Deserialize(inputStream, mode, reverse));
            return CreateValue(values);
        }

        private static string pBaseID(string id)
        {
            // An ID without '&' is kept whole.
            int index = id.IndexOf('&');
            return (index < 0) ? id : id.Substring(0, index);
        }
    }
}
