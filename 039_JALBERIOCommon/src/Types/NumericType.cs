/*
 * Maps between a stored SI quantity and a raw integer or float wire format, and creates values of
 * the type. The CreateValue overloads end in CreateValue(double), which flags the new value as
 * invalid or default when it equals the type's own. Measure-system input is converted into SI
 * through UoMManager before it is stored. Serialize turns values into raw units with pToRaw, and
 * Deserialize reverses this with pScale, each honouring the native type and the invalid value.
 */
using System;
using System.IO;
using System.Text;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A numeric type. Values are the scaled quantity A * 10^B * (raw + C) in the type's SI
    /// representation; the raw number travels in the native format.
    /// </summary>
    [Serializable]
    public class NumericType : Type, INumericType
    {
        string _units;
        INumericValue _min;
        INumericValue _max;
        double _aCoef;
        double _bCoef;
        double _cCoef;
        eNativeType _nativeType;

        internal NumericType(string id, string typeName, string name, byte factor, byte N2Region, int length, string units,
            INumericValue min, INumericValue max, double aCoef, double bCoef, double cCoef,
            INumericValue invalidValue, INumericValue defaultValue, eNativeType nativeType)
            : base(id, typeName, name, factor, N2Region, length, invalidValue, defaultValue)
        {
            _units = units;
            _min = min;
            _max = max;
            _aCoef = aCoef;
            _bCoef = bCoef;
            _cCoef = cCoef;
            _nativeType = nativeType;
        }

        /// <summary>
        /// Min and max are built without a type, so they receive this type once the types are
        /// fixed.
        /// </summary>
        internal override void fixTypes()
        {
            base.fixTypes();
            if (_min != null)
                ((Value)_min).setType(this);
            if (_max != null)
                ((Value)_max).setType(this);
        }

        #region INumericType Members

        public eNativeType NativeType
        {
            get { return _nativeType; }
        }

        /// <summary>
        /// The decimals of the raw resolution A * 10^B: 0.01 gives 2, 0.005 gives 3, 0.5 gives 1.
        /// </summary>
        public int Decimals
        {
            // The 1e-9 keeps an exact power of ten such as 0.01 from rounding up to 3 through
            // floating error. A scale of 10 or more gives a negative count, which Max clamps to 0.
            get { return (int)Math.Max(0, Math.Ceiling(-Math.Log10(pScale()) - 1e-9)); }
        }

        public IQuantity Quantity
        {
            get { return UoMManager.GetInstance().GetQuantity(NumericID.ToString()); }
        }

        public IUnits UnitsOfMeasures
        {
            get { return UoMManager.GetInstance().GetUoMList(this); }
        }

        public ICompatibleUnits CompatibleUnits
        {
            get { return UoMManager.GetInstance().GetCompatibleUoMList(this); }
        }

        public INumericValue Max
        {
            get { return _max; }
        }

        public INumericValue Min
        {
            get { return _min; }
        }

        public double A_Coef
        {
            get { return _aCoef; }
        }

        public double B_Coef
        {
            get { return _bCoef; }
        }

        public double C_Coef
        {
            get { return _cCoef; }
        }

        public INumericValue CreateValue(double val)
        {
            NumericValue nval = new NumericValue(this, val);
            // A temporary value is compared by stored number with the type's invalid and default
            // values: if the invalid value is 0, then CreateValue(0) comes back flagged invalid.
            bool isInvalid = HasInvalid && ((NumericValue)Invalid) == nval;
            bool isDefault = HasDefault && ((NumericValue)Default) == nval;
            return new NumericValue(this, val, isInvalid, isDefault);
        }

        public INumericValue CreateValue(int val)
        {
            return CreateValue((double)val);
        }

        public INumericValue CreateValue(string val)
        {
            // double.Parse uses the current culture here, unlike the invariant text that
            // NumericValue.Serialize writes.
            return CreateValue(double.Parse(val));
        }

        public INumericValue CreateValue(object parms, eMeasureSystem system)
        {
            if (parms is string)
                return CreateValue((string)parms, system);
            return CreateValue(global::System.Convert.ToDouble(parms), system);
        }

        /// <summary>
        /// val is in the unit of the given system; the value stores it in SI and keeps the system.
        /// </summary>
        public INumericValue CreateValue(double val, eMeasureSystem system)
        {
            // The input is converted from its system into SI, then the system is recorded so that
            // PresentationValue converts back for display.
            INumericValue nval = CreateValue(Convert(val, system, eMeasureSystem.SI));
            nval.System = system;
            return nval;
        }

        public INumericValue CreateValue(int val, eMeasureSystem system)
        {
            return CreateValue((double)val, system);
        }

        public INumericValue CreateValue(string val, eMeasureSystem system)
        {
            return CreateValue(double.Parse(val), system);
        }

        /// <summary>
        /// Converts through the base SI unit; a unit that is not physical leaves the value as it is.
        /// </summary>
        public double Convert(double value, eMeasureSystem from, eMeasureSystem to)
        {
            if (from == to)
                return value;

            // Both systems must map to physical units; if either does not, the number is returned
            // unconverted.
            IUnits units = UnitsOfMeasures;
            IPhysicalUnit unitFrom = units[from].Unit as IPhysicalUnit;
            IPhysicalUnit unitTo = units[to].Unit as IPhysicalUnit;
            if (unitFrom == null || unitTo == null)
                return value;

            return unitTo.ConvertFromBaseSIUnit(unitFrom.ConvertToBaseSIUnit(value));
        }

        public string GetFormatString(eMeasureSystem sys)
        {
            // Builds "0." followed by one '0' per decimal of the system's unit: 2 decimals give
            // "0.00".
            StringBuilder builder = new StringBuilder("0.");
            int decimals = UnitsOfMeasures[sys].Decimals;
            for (int i = 0; i < decimals; i++)
            {
                builder.Append("0");
            }
            return builder.ToString();
        }

        #endregion

        protected internal override IValue create(object parms)
        {
            // No value (a point whose value could not be read): an invalid value of the type.
            if (parms == null)
            {
                // The type's default value, so it lies inside min and max, flagged invalid.
                IValue invalid = DoCreateDefaultValue();
                invalid.IsInvalid = true;
                return invalid;
            }
            if (parms is string)
                return CreateValue((string)parms);
            // Only these numeric types are accepted; bool, char or any other object throws.
            if (parms is double || parms is float || parms is int || parms is short || parms is long
                || parms is byte || parms is sbyte || parms is ushort || parms is uint || parms is decimal)
                return CreateValue(global::System.Convert.ToDouble(parms));
            throw new TypesException("The parameter of CreateValue is not compatible with INumericValue.");
        }

        /// <summary>
        /// Zero, or the nearest limit when zero lies outside the range.
        /// </summary>
        protected internal override IValue DoCreateDefaultValue()
        {
            // Example: with min 10 and max 50, 0 is below min and becomes 10; with max -5 instead,
            // it becomes -5.
            double val = 0;
            if (_min != null && val < _min.InternalValue)
                val = _min.InternalValue;
            if (_max != null && val > _max.InternalValue)
                val = _max.InternalValue;
            return CreateValue(val);
        }

        #region Serialization

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode)
        {
            Serialize(outputStream, val, mode, false);
        }

        /// <summary>
        /// Writes the raw number in the machine's byte order, reversed when reverse is set. An
        /// invalid float is written as the invalid bit pattern the type holds.
        /// </summary>
        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, bool reverse)
        {
            // A null value is written as the type's invalid value.
            if (val == null)
                val = GetInvalid();
            INumericValue numValue = (INumericValue)val;
            bool invalid = HasInvalid && numValue.IsInvalid;
            // An invalid value is written from the type's invalid number rather than from its own.
            double value = invalid ? ((INumericValue)Invalid).InternalValue : numValue.InternalValue;

            byte[] bytes;
            switch (_nativeType)
            {
                case eNativeType.Float:
                    // For an invalid float, the stored invalid number is cast to an integer and
                    // its bytes are written, not a float encoding. Deserialize compares the same
                    // integer to recognise it.
                    bytes = invalid ? BitConverter.GetBytes((int)value) : BitConverter.GetBytes((float)value);
                    break;
                case eNativeType.ShortFloat:
                    bytes = invalid ? BitConverter.GetBytes((ushort)value) : Converter.ToShortFloat((float)value);
                    break;
                default:
                    // Integer types write raw = round(value / scale - C), least significant byte
                    // first, Length bytes. Example: scale 0.01, C 0 and value 21.5 give 2150,
                    // written as 0x66 0x08 for a length of 2. A negative raw keeps the low bytes
                    // of its two's complement.
                    long raw = pToRaw(value);
                    bytes = new byte[Length];
                    for (int i = 0; i < bytes.Length; i++)
                        bytes[i] = (byte)(raw >> (8 * i));
                    break;
            }

            if (reverse)
                Array.Reverse(bytes);
            outputStream.Write(bytes, 0, bytes.Length);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode)
        {
            return Deserialize(inputStream, mode, false);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode, bool reverse)
        {
            // The float types have fixed sizes of 4 and 2 bytes; other native types read Length
            // bytes.
            int size = Length;
            if (_nativeType == eNativeType.Float)
                size = 4;
            else if (_nativeType == eNativeType.ShortFloat)
                size = 2;

            byte[] bytes = new byte[size];
            inputStream.Read(bytes, 0, size);
            if (reverse)
                Array.Reverse(bytes);

            double invalid = HasInvalid ? ((INumericValue)Invalid).InternalValue : double.NaN;
            switch (_nativeType)
            {
                case eNativeType.Float:
                    if (HasInvalid && BitConverter.ToInt32(bytes, 0) == (int)invalid)
                        return Invalid;
                    return CreateValue(BitConverter.ToSingle(bytes, 0));
                case eNativeType.ShortFloat:
                    if (HasInvalid && BitConverter.ToUInt16(bytes, 0) == (ushort)invalid)
                        return Invalid;
                    return CreateValue(Converter.FromShortFloat(bytes));
                default:
                    long raw = 0;
                    for (int i = 0; i < size; i++)
                        raw |= (long)bytes[i] << (8 * i);
                    bool signed = (_nativeType == eNativeType.SN1 || _nativeType == eNativeType.SN2 || _nativeType == eNativeType.SN4);
                    // Sign extension for the signed native types: 0xFF 0xFF at size 2 gives 65535
                    // - 65536 = -1.
                    if (signed && size > 0 && (bytes[size - 1] & 0x80) != 0)
                        raw -= 1L << (8 * size);
                    // The invalid value is compared in raw units, through the same conversion
                    // Serialize used to write it.
                    if (HasInvalid && raw == pToRaw(invalid))
                        return Invalid;
                    // Inverse of pToRaw: raw 2150 at scale 0.01 gives 21.5. Rounding to 10
                    // decimals removes floating noise from the multiplication.
                    return CreateValue(Math.Round(pScale() * (raw + _cCoef), 10));
            }
        }

        private double pScale()
        {
            return _aCoef * Math.Pow(10, _bCoef);
        }

        private long pToRaw(double value)
        {
            // Math.Round rounds halves to even here, so a value exactly between two raw steps goes
            // to the even one.
            return (long)Math.Round(value / pScale() - _cCoef);
        }

        #endregion
    }
}
