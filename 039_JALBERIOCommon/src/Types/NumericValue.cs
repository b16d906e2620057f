/*
 * Holds one number in SI terms plus the measure system it is shown in. Conversion to that system
 * happens only when PresentationValue or ToString is read, through the numeric type. A value
 * without a type reports its stored number unconverted.
 */
using System;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A numeric value. The internal value is kept in the type's SI representation; the
    /// presentation value is the same value in the value's measure system.
    /// </summary>
    [Serializable]
    public class NumericValue : Value, INumericValue
    {
        double _value;
        /// <summary>
        /// Starts as SI, so a value shows its stored number until a system is set.
        /// </summary>
        eMeasureSystem _system = eMeasureSystem.SI;

        /// <summary>
        /// A value built before its type; Type.fixTypes sets the type afterwards.
        /// </summary>
        internal NumericValue(double val)
            : base(null)
        {
            _value = val;
        }

        internal NumericValue(IType type, double val)
            : base(type)
        {
            _value = val;
        }

        internal NumericValue(IType type, double val, bool invalid, bool def)
            : base(type, invalid, def)
        {
            _value = val;
        }

        internal NumericValue(IType type, double val, bool invalid, bool def, eMeasureSystem system)
            : base(type, invalid, def)
        {
            _value = val;
            _system = system;
        }

        public static explicit operator NumericValue(double val)
        {
            // The result has no type until one is set, so PresentationValue returns the stored
            // number.
            return new NumericValue(val);
        }

        public double InternalValue
        {
            get { return _value; }
        }

        public double PresentationValue
        {
            get
            {
                INumericType numType = Type as INumericType;
                if (numType == null || _system == eMeasureSystem.SI)
                    return _value;
                return numType.Convert(_value, eMeasureSystem.SI, _system);
            }
        }

        public eMeasureSystem System
        {
            get { return _system; }
            // Changing the system changes only the presentation; the stored SI number is
            // untouched.
            set { _system = value; }
        }

        public IBaseUnit Unit
        {
            // Needs a numeric type; the cast fails otherwise.
            get { return ((INumericType)Type).UnitsOfMeasures[_system].Unit; }
        }

        public double ToNumeric()
        {
            return PresentationValue;
        }

        public override float ToSingle()
        {
            // Unlike ToNumeric, this gives the stored SI number, not the presentation value.
            return (float)_value;
        }

        internal void setIsInvalid(bool invalid)
        {
            IsInvalid = invalid;
        }

        public override string Serialize()
        {
            // Written with the invariant culture, while ToString uses the current culture.
            return _value.ToString(global::System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// The presentation value: in another system than SI rounded to the decimals of its unit, as
        /// the value editor rounds it (21 °C gives 69.8 °F).
        /// </summary>
        public override string ToString()
        {
            INumericType numType = Type as INumericType;
            if (numType == null || _system == eMeasureSystem.SI)
                return _value.ToString();
            return Math.Round(PresentationValue, numType.UnitsOfMeasures[_system].Decimals).ToString();
        }

        public static bool operator ==(NumericValue v1, NumericValue v2)
        {
            if (ReferenceEquals(v1, v2))
                return true;
            if (ReferenceEquals(v1, null) || ReferenceEquals(v2, null))
                return false;
            // Equality compares only the stored SI numbers and ignores the system and the invalid
            // and default flags, so 21 shown in another system equals 21 in SI.
            return v1._value == v2._value;
        }

        public static bool operator !=(NumericValue v1, NumericValue v2)
        {
            return !(v1 == v2);
        }

        public static bool operator >(NumericValue v1, NumericValue v2)
        {
            // Ordering also compares the stored SI numbers.
            return v1._value > v2._value;
        }

        public static bool operator <(NumericValue v1, NumericValue v2)
        {
            return v1._value < v2._value;
        }

        public override bool Equals(object obj)
        {
            return (obj as NumericValue) == this;
        }

        public override int GetHashCode()
        {
            // Hashes the same number that == compares, so equal values get equal hashes.
            return _value.GetHashCode();
        }
    }
}
