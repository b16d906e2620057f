/*
 * Describes a data point that refers to a preference, holds renamed statuses, counts associated
 * states and carries a password level.
 */
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Accounts;

namespace JALBERIO.Common.Displays.Points
{                                   
    public interface IPreferenceDataPoint : IDataPoint
    {
        IPreference ReferencedItem { get; set; }
        ObservableSet<IEnumStatus> RenamedStatuses { get; set; }
        int CountAssociatedStates { get; }
        ILevel PasswordLevel { get; set; }
    }
}
