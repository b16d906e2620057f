/*
 * Holds the range, step, decimals and invalid flag that EditableUnit checks property values
 * against. PrimaryAttribute applies when the unit's measure system is SI, and SecondaryAttribute
 * applies otherwise. Min and Max bound numbers, or the length of strings. HasInvalid lets a NaN
 * number pass validation.
 */
using System;

namespace JALBERIO.Skin.Core
{
    /// <summary>
    /// Speclia attribute for allow/don't allow specific properties.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public abstract class UnitsAttribute : Attribute
    {
        private float mMin;
        private float mMax;
        /// <summary>
        /// The digits after the decimal point in Step's invariant text set the rounding precision
        /// when EditableUnit snaps a value to a step multiple.
        /// </summary>
        private float mStep;
        /// <summary>
        /// Numbers are rounded to this many places before the range test, so with Decimals 1 and
        /// Max 10, the value 10.04 rounds to 10 and passes.
        /// </summary>
        private int mDecimals;
        private bool mHasInvalid;
        private string mUnits;

        /// <summary>
        /// The double arguments are narrowed to float, and Units stays null in this overload.
        /// </summary>
        public UnitsAttribute(double min, double max, double step, int decimals, bool hasInvalid)
        {
            this.mMin = (float)min;
            this.mMax = (float)max;
            this.mDecimals = decimals;
            this.mHasInvalid = hasInvalid;
            this.mStep = (float)step;
        }

        public UnitsAttribute(double min, double max, double step, int decimals, bool hasInvalid, string units)
            : this(min, max, step, decimals, hasInvalid)
        {
            this.mUnits = units;
        }

        public float Min { get { return mMin; } }
        public float Max { get { return mMax; } }
        public float Step { get { return mStep; } }
        public int Decimals { get { return mDecimals; } }
        public bool HasInvalid { get { return mHasInvalid; } }
        public string Units { get { return mUnits; } }
    }

    /// <summary>
    /// Specific property for primary values.
    /// </summary>
    public class PrimaryAttribute : UnitsAttribute
    {
        public PrimaryAttribute(double min, double max, double step, int decimals, bool hasInvalid, string units)
            : base(min, max, step, decimals, hasInvalid, units)
        {
        }

        /// <summary>
        /// Takes float limits, unlike the other constructors, but they widen to double and are
        /// stored as float all the same.
        /// </summary>
        public PrimaryAttribute(float min, float max, double step, int decimals, bool hasInvalid)
            : base(min, max, step, decimals, hasInvalid)
        {
        }
    }

    /// <summary>
    /// Specific property for secondary values.
    /// </summary>
    public class SecondaryAttribute : UnitsAttribute
    {
        public SecondaryAttribute(double min, double max, double step, int decimals, bool hasInvalid, string units)
            : base(min, max, step, decimals, hasInvalid, units)
        {
        }

        public SecondaryAttribute(double min, double max, double step, int decimals, bool hasInvalid)
            : base(min, max, step, decimals, hasInvalid)
        {
        }
    }
}
