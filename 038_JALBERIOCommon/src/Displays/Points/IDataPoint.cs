/*
 * Describes a cloneable data point with a settable label, a value label and a display-writable
 * flag.
 */
using System;

namespace JALBERIO.Common.Displays.Points
{
    public interface IDataPoint : ICloneable
    {
        string PointLabel { get; set; }
        string PointValueLabel { get; }
        bool IsDisplayWritable { get; }
    }
}
