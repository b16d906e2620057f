/*
 * A point type that lists the preferences available to its points.
 */
using JALBERIO.Common.Displays.Points;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Points
{
    public interface IPreferencePointType : IPointType
    {
        ObservableSet<IPreference> AvailablePreferences{ get; }
    }

}
