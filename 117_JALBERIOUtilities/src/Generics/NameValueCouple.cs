/*
 * Pairs a name with a value. Equality uses both name and value, but ordering uses only the value,
 * so two couples can compare as zero and still be unequal. Serialize writes "(name,value)", the
 * overload takes a separator and an order, and ToString gives the default form.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Utilities.Generics
{
    /// <summary>
    /// A value with a name; couples are ordered by value.
    /// </summary>
    [Serializable]
    public class NameValueCouple<TValue, TName> : INameValueCouple<TValue, TName>,
        IComparable<INameValueCouple<TValue, TName>>, IComparable, ICloneable
    {
        private TName m_name;
        private TValue m_value;

        public NameValueCouple(TName name, TValue value)
        {
            m_name = name;
            m_value = value;
        }

        public virtual TName Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        public TValue Value
        {
            get { return m_value; }
        }

        /// <summary>
        /// Writes "(name,value)", the form Converter.ParseState reads back.
        /// </summary>
        public virtual string Serialize()
        {
            return "(" + Name + "," + Value + ")";
        }

        /// <summary>
        /// With bValueFirst set and separator ';', name "On" and value 1 give "(1;On)".
        /// </summary>
        public virtual string Serialize(char chSeparator, bool bValueFirst)
        {
            return bValueFirst ? "(" + Value + chSeparator + Name + ")" : "(" + Name + chSeparator + Value + ")";
        }

        public override string ToString()
        {
            return Serialize();
        }

        /// <summary>
        /// Two couples are equal when both name and value are.
        /// </summary>
        public override bool Equals(object obj)
        {
            INameValueCouple<TValue, TName> other = obj as INameValueCouple<TValue, TName>;
            return other != null && Equals(Name, other.Name) && Equals(Value, other.Value);
        }

        public override int GetHashCode()
        {
            // XOR of the two hashes keeps equal couples at equal hash codes; a null part counts as
            // 0.
            return (Name == null ? 0 : Name.GetHashCode()) ^ (Value == null ? 0 : Value.GetHashCode());
        }

        public int CompareTo(INameValueCouple<TValue, TName> other)
        {
            if (other == null)
                return 1;
            // A null other sorts before this couple, and CompareTo(object) passes an object of
            // another type here as null too.
            return Comparer<TValue>.Default.Compare(Value, other.Value);
        }

        public int CompareTo(object obj)
        {
            return CompareTo(obj as INameValueCouple<TValue, TName>);
        }

        public virtual object Clone()
        {
            // Memberwise copy, so the name and value references are shared, not cloned.
            return this.MemberwiseClone();
        }
    }
}
