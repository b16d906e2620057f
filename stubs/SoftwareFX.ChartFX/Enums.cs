// Stand-in for SoftwareFX ChartFX: the enumerations the callers use.
using System;

namespace SoftwareFX.ChartFX
{
    /// <summary>How a series is drawn.</summary>
    public enum Gallery
    {
        Lines,
        Step
    }

    public enum MarkerShape
    {
        None
    }

    [Flags]
    public enum ChartType
    {
        EvenSpacing = 0x1
    }

    [Flags]
    public enum ChartTypeEx
    {
        Realtime = 0x1
    }

    /// <summary>
    /// What OpenData/CloseData work on. With the 0x80 bit OpenData appends points after the
    /// existing ones, and point indexes until CloseData count from the first appended point.
    /// </summary>
    [Flags]
    public enum COD
    {
        Values = 0x1
    }

    /// <summary>Bit 1 clears the values, bit 2 the point legends.</summary>
    [Flags]
    public enum ClearDataFlag
    {
        Values = 0x1,
        Legends = 0x2
    }

    /// <summary>The Y axis of a series, as an index into Chart.Axis (Main is Axis[0]).</summary>
    public enum YAxis
    {
        Main = 0
    }

    public enum AxisPosition
    {
        Near
    }

    public enum CommandStyle
    {
        Button,
        Toggle
    }
}
