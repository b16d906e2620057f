/*
 * Describes a display item preference with an ID, a name, an in-use flag and a set of statuses.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Points
{
    public interface IPreference : IDisplayItem
    {
        int Id { get; }
        string Name { get; }
        bool InUse { get; }
        ObservableSet<IEnumStatus> PreferenceStatuses { get; }

    }
}
