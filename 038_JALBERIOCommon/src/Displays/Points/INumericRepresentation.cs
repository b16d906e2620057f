/*
 * Describes one cloneable way to show a numeric value: its measure system, conversion function,
 * decimal digits, Min and Max range, unit label and selection flag.
 */
using System;

using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Displays.Points
{
    public interface INumericRepresentation : ICloneable
    {
        eMeasureSystem UoMSystem { get; set; }

        ISystemUoM ConversionFunction { get; set; }
        Int32 DecimalDigits { get; set; }
        double Max { get; set; }
        double Min { get; set; }
        string UoMLabel { get; set; }

        bool IsSelected { get; set; }

    }
}
