/*
 * An array value that holds its elements in a Values collection; length, index access, enumeration
 * and both text forms go to that collection.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace JALBERIO.Common.Types
{
    [Serializable]
    public class ArrayValue : Value, IArrayValue
    {
        Values _elements;

        internal ArrayValue(IType type, IEnumerable<IValue> elements)
            : base(type)
        {
            _elements = new Values(elements);
        }

        public int Length
        {
            get { return _elements.Count; }
        }

        /// <summary>
        /// The indexer has no setter, so elements cannot be replaced through this value.
        /// </summary>
        public IValue this[int index]
        {
            get { return _elements[index]; }
        }

        public IEnumerator GetEnumerator()
        {
            return ((IEnumerable)_elements).GetEnumerator();
        }

        public override string Serialize()
        {
            return _elements.Serialize();
        }

        public override string ToString()
        {
            return _elements.ToString();
        }
    }
}
