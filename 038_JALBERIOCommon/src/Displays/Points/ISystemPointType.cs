/*
 * A point type listing the system items available to its points.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Points
{
    public interface ISystemPointType : IPointType
    {
        ObservableSet<ISystem> AvailableSystemItems { get; }
    }
}
