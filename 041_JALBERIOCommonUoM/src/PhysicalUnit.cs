/*
 * Converts values between a unit and its quantity's SI base unit using base = value x A x 10^B + C
 * and the inverse of that formula.
 */
using System;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.UoM
{
    [Serializable]
    internal class PhysicalUnit : BaseUnit, IPhysicalUnit
    {
        double _a;
        double _b;
        double _c;
        IReadOnlyList<eMeasureSystem> _unitSystems;

        internal PhysicalUnit(String id, String label, String flatLabel, String description, IQuantity quantity, double a, double b, double c, IReadOnlyList<eMeasureSystem> unitSystems)
            : base(id, label, flatLabel, description, quantity)
        {
            _a = a;
            _b = b;
            _c = c;
            _unitSystems = unitSystems;
        }

        public double A { get { return _a; } }

        public double B { get { return _b; } }

        public double C { get { return _c; } }

        /// <summary>
        /// Reads through UnitQuantity, so it throws NullReferenceException while the quantity is
        /// still null.
        /// </summary>
        public IPhysicalUnit SIBaseUnit { get { return UnitQuantity.SIBaseUnit; } }

        public IReadOnlyList<eMeasureSystem> UnitSystems { get { return _unitSystems; } }

        public double ConvertToBaseSIUnit(double value)
        {
            return ((value * _a) * Math.Pow(10, _b) + _c);
        }

        /// <summary>
        /// Example with A = 2, B = 3, C = 1: ConvertToBaseSIUnit(4) gives 8001, and this gives
        /// (8001 - 1) / 2000 = 4. A = 0 makes the divisor zero.
        /// </summary>
        public double ConvertFromBaseSIUnit(double value)
        {
            return (value - _c) / (_a * Math.Pow(10, _b));
        }
    }
}
