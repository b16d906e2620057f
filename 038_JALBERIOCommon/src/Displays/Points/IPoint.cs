/*
 * Describes a placed, cloneable point. It has its type, localized labels for its name and value,
 * and the data point behind it. It can be moved to a location, and it has flags that say whether
 * it may be cloned or replaced.
 */
using System;

using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Displays.Points
{
    public interface IPoint : ICloneable
    {
        IPointType Type { get; }
        
        ILocalizedLabel PointLabel { get; }
        ILocalizedLabel PointValueLabel { get; }
        
        /// <summary>
        /// Gets the DataPoint associated to this Point
        /// </summary>
        IDataPoint DataPoint { get; }

        void MoveTo(Location location);
        bool IsCloneable { get; }
        bool CanBeReplaced { get; }
    }
}
