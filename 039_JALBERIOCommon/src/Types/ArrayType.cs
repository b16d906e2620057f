/*
 * Describes a variable-length list type: it wraps one element type and hands parsing, binary
 * writing and binary reading of each element to it. Text input is split into top-level entries by
 * SplitValues, and each entry goes to the element type's CreateValue, so nested braces reach
 * nested array types intact. The binary form is the elements back to back with no count, which is
 * why reading runs to the end of the stream.
 */
using System;
using System.Collections.Generic;
using System.IO;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A list of values of one element type. The number of elements is the value's own, so the
    /// type has no fixed length.
    /// </summary>
    [Serializable]
    public class ArrayType : Type, IArrayType
    {
        IType _elementType;

        /// <summary>
        /// Passes a length of 0 to the base, as the element count belongs to each value.
        /// </summary>
        internal ArrayType(string id, string typeName, string name, byte factor, byte N2Region, IValue invalidValue, IValue defaultValue, IType elementType)
            : base(id, typeName, name, factor, N2Region, 0, invalidValue, defaultValue)
        {
            _elementType = elementType;
        }

        internal ArrayType(string id, string name, IValue invalidValue, IValue defaultValue, IType elementType)
            : this(id, "", name, 0x00, 0x00, invalidValue, defaultValue, elementType)
        {
        }

        public IType ElementType
        {
            get { return _elementType; }
        }

        public IArrayValue CreateValue(IValue[] values)
        {
            return new ArrayValue(this, values);
        }

        public IArrayValue CreateValue(IEnumerable<IValue> values)
        {
            return new ArrayValue(this, values);
        }

        /// <summary>
        /// Takes element values, or text "{v1 v2 ...}" as the value's ToString writes it.
        /// </summary>
        protected internal override IValue create(object parms)
        {
            if (parms is IEnumerable<IValue>)
                return CreateValue((IEnumerable<IValue>)parms);
            if (parms is string)
            {
                List<IValue> values = new List<IValue>();
                // An entry such as "{c d}" is handed on unsplit, so an element type that is itself
                // an array splits it again.
                foreach (string text in SplitValues((string)parms))
                    values.Add(_elementType.CreateValue(text));
                return CreateValue(values);
            }
            throw new TypesException("The parameter of CreateValue is not compatible with IArrayValue.");
        }

        protected internal override IValue DoCreateDefaultValue()
        {
            return CreateValue(new IValue[0]);
        }

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode)
        {
            Serialize(outputStream, val, mode, false);
        }

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, bool reverse)
        {
            // A null value writes nothing.
            if (val == null)
                return;
            // Each element is written by the element type with the same mode and byte order.
            foreach (IValue element in (IArrayValue)val)
                ((ITypeEx)_elementType).Serialize(outputStream, element, mode, reverse);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode)
        {
            return Deserialize(inputStream, mode, false);
        }

        /// <summary>
        /// Reads elements until the stream ends.
        /// </summary>
        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode, bool reverse)
        {
            List<IValue> values = new List<IValue>();
            // Needs a stream whose Position and Length are available, and consumes everything left
            // in it, so the array has to be the last content of the stream.
            while (inputStream.Position < inputStream.Length)
                values.Add(((ITypeEx)_elementType).Deserialize(inputStream, mode, reverse));
            return CreateValue(values);
        }

        /// <summary>
        /// Splits "{a b {c d}}" into its top-level entries "a", "b", "{c d}".
        /// </summary>
        internal static List<string> SplitValues(string text)
        {
            List<string> entries = new List<string>();
            text = text.Trim();
            // Only one outer pair of braces is removed, after trimming.
            if (text.StartsWith("{") && text.EndsWith("}"))
                text = text.Substring(1, text.Length - 2);

            int depth = 0;
            int start = 0;
            // Runs one step past the end so the last entry is flushed. "{a b {c d}}" becomes "a b
            // {c d}" and splits at spaces at depth 0 into "a", "b" and "{c d}". The i > start test
            // drops the empty entries that repeated spaces would make.
            for (int i = 0; i <= text.Length; i++)
            {
                if (i == text.Length || (text[i] == ' ' && depth == 0))
                {
                    if (i > start)
                        entries.Add(text.Substring(start, i - start));
                    start = i + 1;
                }
                else if (text[i] == '{')
                    depth++;
                else if (text[i] == '}')
                    depth--;
            }
            return entries;
        }
    }
}
