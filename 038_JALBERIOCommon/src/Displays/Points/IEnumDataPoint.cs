/*
 * Describes a data point tied to an application item. It holds a set of enum statuses, a read-only
 * flag and a password level, and has a method that sets the selection of its statuses from one
 * flag.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.Common.Displays.Points
{
    public interface IEnumDataPoint : IDataPoint, IApplicationSource, IApplicationTarget, IControlApplicationItem
    {
        ObservableSet<IEnumStatus> EnumStatuses { get; set; }
        bool ReadOnly { get; set; }
        
        ILevel PasswordLevel { get; set; }

        void SetStatusesSelection(bool sel);
    }
}
