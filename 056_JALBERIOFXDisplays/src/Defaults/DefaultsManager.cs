using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.FX.Displays.Points;

namespace JALBERIO.FX.Displays.Defaults
{
    /// <summary>
    /// Lays a new point out on its row the display's default way: the label from the first
    /// column, the value (and the unit of a numeric point) aligned to the end of the row.
    /// </summary>
    internal static class DefaultsManager
    {
        /// <summary>
        /// Without automatic fitting the point keeps the place it was created at; a row too short
        /// for label, value and unit keeps it too.
        /// </summary>
        internal static void AdjustPoint(IDisplay display, IPoint point, bool automaticFitting)
        {
            if (!automaticFitting || display.VisualArea == null)
            {
                return;
            }
            DefaultRepresentation rep = GetDefaultRepresentation(display, point);
            if (rep.TextSize < 1)
            {
                return;
            }
            int row = point.PointLabel.CurrentLocation.Y;
            ((LocalizedLabel)point.PointLabel).Move(rep.TextColumn, row);
            ((LocalizedLabel)point.PointValueLabel).Move(rep.ValueColumn, row);
            NumericDefaultRepresentation numRep = rep as NumericDefaultRepresentation;
            if (numRep != null)
            {
                ((LocalizedLabel)((INumericPoint)point).UoMLabel).Move(numRep.UomColumn, row);
            }
        }

        private static DefaultRepresentation GetDefaultRepresentation(IDisplay display, IPoint point)
        {
            int cols = display.VisualArea.Cols;
            int valueSize = point.PointValueLabel.Value.Length;
            INumericPoint numeric = point as INumericPoint;
            if (numeric != null)
            {
                int uomColumn = cols - numeric.UoMLabel.Value.Length;
                int decimals = (point.DataPoint is NumericDataPoint) ? ((NumericDataPoint)point.DataPoint).MaxDecimals : 0;
                return new NumericDefaultRepresentation(uomColumn - 1 - valueSize, valueSize, uomColumn, decimals);
            }
            return new DefaultRepresentation(cols - valueSize, valueSize);
        }
    }
}
