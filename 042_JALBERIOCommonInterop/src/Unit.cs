using System;
using System.Runtime.InteropServices;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Interop
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class Unit
    {
        /// <summary>
        /// Coefficients copied from an IPhysicalUnit; they stay 0 when the unit is not physical.
        /// </summary>
        private double a;
        private double b;
        private double c;
        private double _min;
        private double _max;
        private double _invalid;
        private double _default;
        private String label;
        private int _decimals;
        private bool isPhysical;

        /// <summary>
        /// Leaves every numeric value at 0, the label empty and IsPhysical false.
        /// </summary>
        internal Unit()
        {
            isPhysical = false;
            label = "";
        }

        internal Unit(IBaseUnit unit, int decimals, double min, double max, double invalid, double def)
        {
            // The unit must not be null, because its Label is read before any other check.
            this.label = unit.Label;
            
            this.isPhysical = false;
            this._decimals = decimals;
            this._min = min;
            this._max = max;
            this._invalid = invalid;
            this._default = def;
            // Only a physical unit supplies coefficients; for any other unit, a, b and c keep
            // their default of 0.
            if (unit is IPhysicalUnit)
            {
                this.isPhysical = true;
                IPhysicalUnit pUnit = (IPhysicalUnit)unit;
                this.a = pUnit.A;
                this.b = pUnit.B;
                this.c = pUnit.C;
            }
        }

        [ComVisible(true)]
        public double Min
        {
            get { return _min; }
        }
        [ComVisible(true)]
        public double Max
        {
            get { return _max; }
        }
        [ComVisible(true)]
        public double Invalid
        {
            get { return _invalid; }
        }
        [ComVisible(true)]
        public double Default
        {
            get { return _default; }
        }

        [ComVisible(true)]
        public int Decimals
        {
            get { return _decimals; }
        }

        [ComVisible(true)]
        public double A
        {
            get { return a; }
        }
        [ComVisible(true)]
        public double B 
        {
            get { return b; }
        }
        [ComVisible(true)]
        public double C
        {
            get { return c; }
        }
        [ComVisible(true)]
        public string Label
        {
            get { return label; }
        }
        [ComVisible(true)]
        public bool IsPhysical
        {
            get { return isPhysical; }
        }
    }
}
