using System;
using System.Drawing;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Logical representation of an application item. It has a datapoint associated
	/// a NamePoint label and a ValuePoint label
	/// </summary>
    public interface IPoint : ICloneable
    {
        /// <summary>
        /// Point type.
        /// </summary>
        IPointType Type { get; }
        /// <summary>
        /// Point label.
        /// </summary>
        ILocalizedLabel PointLabel { get; }
        /// <summary>
        /// Point value label.
        /// </summary>
        ILocalizedLabel PointValueLabel { get; }
        /// <summary>
        /// Point datapoint.
        /// </summary>
        IDataPoint DataPoint { get; }
        /// <summary>
        /// User to move a point.
        /// </summary>
        /// <param name="location"></param>
        void MoveTo(Location location);
        /// <summary>
        /// Indicates weter a point can be cloned or not.
        /// </summary>
        bool IsCloneable { get; }
        /// <summary>
        /// Indicates weter a point can be replaced or not.
        /// </summary>
        bool CanBeReplaced { get; }
    }
}
