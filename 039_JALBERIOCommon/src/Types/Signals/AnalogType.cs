/*
 * Describes an analog signal carried as a 16-bit value. It holds the range, unit text, sensor name
 * and unit-of-measure number, creates NumericValue instances bound to itself, and reads and writes
 * values as two-byte signed integers. Values can be built from numbers or text and can be tagged
 * with a measure system. The double-based path also converts non-SI input into the SI system's
 * unit through each unit's base-SI conversion. Unit lists and the quantity come from the
 * UoMManager singleton on every access, keyed by this type. The default value is Min, and
 * CreateValue flags any new value equal to it as the default.
 */
using System;
using System.Text;
using System.IO;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Signals;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types.Signals
{
    [Serializable]
    public class AnalogType : SignalType, INumericType
    {
        double _min;
        double _max;
        string _units;
        string _sensorName;
        /// <summary>
        /// Unit-of-measure number; it is returned as NumericID and, as text, used as the key for
        /// Quantity.
        /// </summary>
        int _UoMType;

        internal AnalogType(string sID, byte fwID, string sensorName, eChannelDirection dir, double min, double max, string unit, int snvt) :
            base(sID, fwID, dir)
        {
            // _min must be assigned before the default value is created below, because
            // DoCreateDefaultValue builds the default from it.
            _min = min;
            _max = max;
            _units = unit;
            _UoMType = snvt;
            // No invalid marker is defined, so CreateValue skips the Invalid comparison while
            // HasInvalid is false.
            _hasInvalid = false;
            _defaultValue = this.DoCreateDefaultValue();
            _hasDefault = true;
            _sensorName = sensorName;
        }

        public override int Length
        {
            get
            {
                // Matches the two bytes that Serialize writes and Deserialize reads.
                return 2;
            }
        }

        public string SensorName
        {
            get 
            { 
                return _sensorName; 
            }
        }

        public override eChannelType ChannelType
        {
            get { return eChannelType.Analog; }
        }

        public override string SignalName
        {
            get { return _sensorName; }
        }

        #region INumericType Members
        public override int NumericID
        {
            get { return _UoMType; }
        }

        public string Units
        {
            get { return _units; }
        }

        public double Min
        {
            get { return _min; }
        }

        public double Max
        {
            get { return _max; }
        }

        #endregion

        #region IType Members

        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode)
        {
            Serialize(outputStream, val, mode, false);
        }
        
        public override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, bool reverse)
        {
            // The value is narrowed to a signed 16-bit integer, so any fraction is dropped and
            // only -32768..32767 fits. For example, 300.7 is written as 300.
            short rawResult = (short)((INumericValue)val).ToNumeric();
            // BitConverter uses the host's byte order, e.g. 300 gives {0x2C, 0x01} on a
            // little-endian machine.
            byte[] serializedValue = BitConverter.GetBytes(rawResult);
            // reverse flips the two bytes, so 300 becomes {0x01, 0x2C} on a little-endian host;
            // the reader must pass the same flag.
            if (reverse) Array.Reverse(serializedValue);
            outputStream.Write(serializedValue, 0, serializedValue.Length);
        }

        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode)
        {
            return this.Deserialize(inputStream, mode, false);
        }

        /// <summary>
        /// Reads two bytes as the signed 16-bit value that Serialize writes.
        /// </summary>
        public override IValue Deserialize(Stream inputStream, eSerializedFormat mode, bool reverse)
        {
            double returnVal = 0;

            byte[] serializedValue = new byte[2];

            serializedValue[0] = (byte)inputStream.ReadByte();
            serializedValue[1] = (byte)inputStream.ReadByte();

            // Reversing before decoding undoes a reversed write, so both sides must agree on the
            // flag.
            if (reverse) Array.Reverse(serializedValue);

            // Read as signed, e.g. {0xFF, 0xFF} on a little-endian host gives -1, not 65535.
            returnVal = BitConverter.ToInt16(serializedValue, 0);

            // Built through CreateValue so a decoded value equal to Min gets the same default flag
            // as any other new value.
            return this.CreateValue(returnVal);
        }

        protected internal override IValue create(object parms)
        {
            double val = 0;
            // Boxed float, int, byte, short, long and double are converted. A string is parsed
            // with double.Parse, which throws FormatException on bad text. Any other type, null
            // included, yields 0.
            if (parms is float || parms is int || parms is byte || parms is short || parms is long || parms is double)
                val = System.Convert.ToDouble(parms);
            if (parms is string) val = double.Parse((string)parms);
            return new NumericValue(this, val);
        }

        /// <summary>
        /// Same input rules as create, but the number is only tagged with the given system and not
        /// converted, unlike CreateValue(double, eMeasureSystem).
        /// </summary>
        protected internal IValue create(object parms, eMeasureSystem system)
        {
            double val = 0;
            if (parms is float || parms is int || parms is byte || parms is short || parms is long || parms is double)
                val = System.Convert.ToDouble(parms);
            if (parms is string) val = double.Parse((string)parms);
            return new NumericValue(this, val, false, false, system);
        }
        
        protected internal override IValue DoCreateDefaultValue()
        {
            // The third and fourth NumericValue arguments are the invalid and default flags, as
            // CreateValue passes them. The default is therefore Min, flagged as default.
            return new NumericValue(this, _min, false, true);
        }

        public eNativeType NativeType
        {
            get { return eNativeType.Float; }
        }

        /// <summary>
        /// Fixed at 0; GetFormatString takes its decimals from the unit list instead.
        /// </summary>
        public int Decimals
        {
            get { return 0; }
        }

        /// <summary>
        /// Converts through the base SI unit: from-unit to SI, then SI to the target unit. If
        /// either unit is not an IPhysicalUnit, the result is 0.
        /// </summary>
        public double Convert(double value, eMeasureSystem from, eMeasureSystem to)
        {           
            double returnVal = 0;

            // UnitsOfMeasures asks UoMManager each time it is read, so this method does two
            // lookups.
            IBaseUnit unitFrom = UnitsOfMeasures[from].Unit;
            IBaseUnit unitTo = UnitsOfMeasures[to].Unit;

            if (unitFrom is IPhysicalUnit && unitTo is IPhysicalUnit)
            {
                IPhysicalUnit physUnitFrom = (IPhysicalUnit)unitFrom;
                IPhysicalUnit phusUnitTo = (IPhysicalUnit)unitTo;
                double si = physUnitFrom.ConvertToBaseSIUnit(value);
                returnVal = phusUnitTo.ConvertFromBaseSIUnit(si);
            }

            return returnVal;
        }

        /// <summary>
        /// Builds a numeric format pattern from the chosen system's decimals: 2 gives "0.00", and 0
        /// gives "0.".
        /// </summary>
        public string GetFormatString(eMeasureSystem sys)
        {
            StringBuilder builder = new StringBuilder("0.");

            int decimals = UnitsOfMeasures[sys].Decimals;

            for (int i=0; i<decimals; i++)
            {
                builder.Append("0");
            }

            return builder.ToString();
        }

        #endregion INumericType Members

        #region IType implementation
        public new INumericValue Default
        {
            get { return (INumericValue)base.Default; }
        }

        public new INumericValue Invalid
        {
            get { return (INumericValue)base.Invalid; }
        }

        /// <summary>
        /// A new instance on every call; Max has no flags, while Min carries the default flag like
        /// DoCreateDefaultValue.
        /// </summary>
        INumericValue INumericType.Max
        {
            get { return new NumericValue(this, _max, false, false); }
        }

        INumericValue INumericType.Min
        {
            get { return new NumericValue(this, _min, false, true); }
        }

        public INumericValue CreateValue(object parms)
        {
            return (INumericValue)create(parms);
        }

        /// <summary>
        /// The value is compared with Invalid and Default by NumericValue's == operator. Each
        /// comparison runs only when HasInvalid or HasDefault is true. With Min = 0, CreateValue(0)
        /// returns a value flagged as default.
        /// </summary>
        public INumericValue CreateValue(double val)
        {
            NumericValue nval = new NumericValue(this, val);
            bool hasInvalid = HasInvalid && ((NumericValue)Invalid) == nval;
            bool hasDefault = HasDefault && ((NumericValue)Default) == nval;
            NumericValue nvMax = new NumericValue(this, Max);
            NumericValue nvMin = new NumericValue(this, Min);
            if (nval > nvMax || nval < nvMin)
            {
            }
            return new NumericValue(this, val, hasInvalid, hasDefault);
        }

        public INumericValue CreateValue(int val)
        {
            return CreateValue((double)val);
        }

        /// <summary>
        /// double.Parse uses the current culture and throws on unparsable text.
        /// </summary>
        public INumericValue CreateValue(string val)
        {
            return CreateValue(double.Parse(val));
        }

        public INumericValue CreateValue(object parms, eMeasureSystem system)
        {
            return (INumericValue)this.create(parms, system);
        }

        /// <summary>
        /// Input in a non-SI system is converted to the SI system's unit through the base SI unit.
        /// SI input, or a non-physical unit, passes through unchanged.
        /// </summary>
        public INumericValue CreateValue(double val, eMeasureSystem system)
        {
            IBaseUnit unitFrom = UnitsOfMeasures[system].Unit;

            double convertedValue = val;
            if (unitFrom is IPhysicalUnit && system != eMeasureSystem.SI)
            {
                IPhysicalUnit physUnitCurrent = (IPhysicalUnit)UnitsOfMeasures[UoM.eMeasureSystem.SI].Unit;
                IPhysicalUnit physUnitFrom = (IPhysicalUnit)unitFrom;
                convertedValue = physUnitFrom.ConvertToBaseSIUnit(val);
                convertedValue = physUnitCurrent.ConvertFromBaseSIUnit(convertedValue);
            }

            INumericValue nval = CreateValue(convertedValue);
            // The system is set after creation, so the value holds the SI-system number but
            // records the system it was entered in.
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

        public IQuantity Quantity
        {
            get {
                // The integer is turned into text for the lookup, e.g. 5 becomes "5".
                return UoMManager.GetInstance().GetQuantity("" + this._UoMType);
            }
        }

        public IUnits UnitsOfMeasures
        {
            get 
            {
                return UoMManager.GetInstance().GetUoMList(this);
            }
        }

        /// <summary>
        /// Always null here, so callers must handle a missing compatible-unit list.
        /// </summary>
        public ICompatibleUnits CompatibleUnits
        {
            get { return null; }
        }

        /// <summary>
        /// Signal values are already in engineering units: A = 1, B = 0, C = 0.
        /// </summary>
        public double A_Coef
        {
            get { return 1; }
        }

        public double B_Coef
        {
            get { return 0; }
        }

        public double C_Coef
        {
            get { return 0; }
        }

        #endregion IType implemenation

    }
}
