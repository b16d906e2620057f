using System;
using System.Text;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.Common.UoM
{
    [Serializable]
    internal class SystemUoM : ISystemUoM
    {
        // Attributes
        private eMeasureSystem _system;
        private IBaseUnit _unit;
        private INumericType _oNumericType;
        private double _min;
        private double _max;
        private double _invalid;
        private double _default;
        private int _decimals;
        private int _unitID;

        internal SystemUoM(eMeasureSystem system, IBaseUnit unit, INumericType type, int decimals, int unitID)
        {
            _system = system;
            _unit = unit;
            _oNumericType = type;
            _decimals = decimals;
            _unitID = unitID;
        }

        #region ISystemUoM Members

        /// <summary>
        /// This is the raw converted invalid value with no rounding and no clash check, so it can
        /// differ from Invalid; it is NaN when the type has no invalid value.
        /// </summary>
        public double CalculatedInvalid
        {
            get
            {
                double Invalid = double.NaN;

                if (_oNumericType.HasInvalid)
                {
                    INumericValue NumericInvalid = (INumericValue)_oNumericType.Invalid;

                    Invalid = pConvert(NumericInvalid.InternalValue); 
                }

                return Invalid;
            }
        }

        /// <summary>
        /// Every read recomputes the value and overwrites the cached field.
        /// </summary>
        public double Defaut
        {
            get 
            {
                _default = pConvert(((INumericValue)_oNumericType.GetDefault()).ToNumeric());
                return _default;
            }
        }

        /// <summary>
        /// Rounding the converted minimum can push it below the type's SI minimum. The value is
        /// stepped up one decimal unit at a time until its SI equivalent is no longer under the
        /// limit, with a tolerance of a tenth of a step.
        /// </summary>
        public double Min
        {
            get 
            {
                double min = pConvert(_oNumericType.Min.InternalValue);
                int dec = Decimals;
                double minim = Math.Round(min, dec);
                // s'ha de comprobar que sense decimals el valor no esta per sota el minim + 1
                // ja que al rodosnejar el maxim pot quedar inferior a l'original en ser un enter el rodondejat
                double internalValue = _oNumericType.Min.InternalValue;
                double convVal = _oNumericType.Convert(minim, _system, eMeasureSystem.SI);
                double increment = Math.Pow(10, -dec);
                int lim = 0;

                // Example: with 0 decimals, a converted minimum of -40.4 rounds to -40, which is
                // fine, but -39.6 rounds to -40, which lies under the limit, so it steps to -39.
                while (BaseConverter.DoubleLess(convVal, internalValue, increment / 10))
                {
                    minim += increment;
                    convVal = _oNumericType.Convert(minim, _system, eMeasureSystem.SI);

                    // per evitar possibles bucles infinits forcem a sortir
                    if (lim++ > 5)
                    {
                        break;
                    }
                }

                _min = minim;
                return Math.Round(_min, dec); 
            }
        }

        /// <summary>
        /// This mirrors Min: a rounded maximum that converts above the SI maximum is stepped down
        /// one decimal unit at a time, for at most seven steps.
        /// </summary>
        public double Max 
        {
            get 
            {
                double max = pConvert(_oNumericType.Max.InternalValue);
                int dec = Decimals;
                double maxim = Math.Round(max, dec);
                // s'ha de comprobar que sense decimals el valor no esta per sobre del maxim - 1
                // ja que al rodosnejar el maxim pot quedar superior a l'original en ser un enter el rodondejat
                double internalValue = _oNumericType.Max.InternalValue;
                double convVal = _oNumericType.Convert(maxim, _system, eMeasureSystem.SI);
                double increment = Math.Pow(10, -dec);
                int lim = 0;

                while (BaseConverter.DoubleGreater(convVal, internalValue, increment / 10))
                {
                    maxim -= increment;
                    convVal = _oNumericType.Convert(maxim, _system, eMeasureSystem.SI);

                    // per evitar possibles bucles infinits forcem a sortir
                    if (lim++ > 5)
                    {
                        break;
                    }
                }

                _max = maxim;
                return Math.Round(_max, dec);     
            }
        }

        public eMeasureSystem System
        {
            get { return _system; }
        }

        public IBaseUnit Unit
        {
            get { return _unit; }
        }

        /// <summary>
        /// Reading this also evaluates Min and Max, which refreshes the cached _min and _max fields
        /// used below.
        /// </summary>
        public double Invalid
        {
            get 
            {
                if (_oNumericType.HasInvalid)
                {
                    INumericValue NumericInvalid = (INumericValue)_oNumericType.Invalid;

                    double invalid = pConvert(NumericInvalid.InternalValue);
                    int dec = Decimals;
                    double increment = Math.Pow(10, -dec);
                    _invalid = Math.Round(invalid, dec);

                    // Per evitar possibles confusions entre valor màxim / mínim o invàlid
                    // en el cas d'unes unitats de progrés declarades incorrectament, 
                    // l'invalid serà invàlid. Anem a comprovar-ho
                    if ((_oNumericType.NativeType != eNativeType.String) && (_oNumericType.NativeType != eNativeType.Address))
                    {
                        double minCond = Min - _invalid - increment;
                        double maxCond = _invalid - Max - increment;

                        // The invalid value collides when it lies no more than one step outside
                        // the range [Min, Max]. It is then moved one step outside the range, above
                        // _max when it is closer to Max and below _min otherwise.
                        if ((minCond <= 0) && (maxCond <= 0))
                        {
                            if (minCond < maxCond)
                                _invalid = _max + increment;
                            else
                                _invalid = _min - increment;
                        }
                    }
                    
                }
                else
                {
                    // Types with no invalid value report NaN, so callers must test with
                    // double.IsNaN, because NaN never compares equal.
                    _invalid = Double.NaN; // Podría ser infinit...
                }

                return _invalid; 
            }
        }

        public INumericType VariableType
        {
            get { return _oNumericType; }
        }

        public int Decimals
        {
            get { return _decimals; }
        }

        /// <summary>
        /// The type's limits are stored in SI. The value goes into base SI through the type's SI
        /// unit, then out into this representation's unit.
        /// </summary>
        private double pConvert(double x)
        {
            double val = x;

            // In SI the value is returned unchanged, with no conversion through the SI unit.
            if (_system != eMeasureSystem.SI)
            {
                IBaseUnit SI;
                IBaseUnit origin;

                SI = _oNumericType.UnitsOfMeasures[eMeasureSystem.SI].Unit;
                origin = _unit;
           
                // Both units must be PhysicalUnit, or the cast throws InvalidCastException.
                PhysicalUnit SIUoM = (PhysicalUnit)SI;
                PhysicalUnit ODestiUoM = (PhysicalUnit)origin;

                val = SIUoM.ConvertToBaseSIUnit(x);
                val = ODestiUoM.ConvertFromBaseSIUnit(val);
            }

            return val;
        }

        public int UnitID
        {
            get { return _unitID; }
        }
        #endregion
    }
}
