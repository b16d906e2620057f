using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Accounts;
using JALBERIO.FX.Displays.Interfaces.Buttons;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
    /// Represents a datapoint that deals with enumerations (like N1). Has a set of IEnumStatus that can be changed.
    /// </summary>
    public interface IEnumDataPoint : IDataPoint, IApplicationSource, IApplicationTarget, IControlApplicationItem
    {
        /// <summary>
        /// Only selected statuses are offered; SetStatusesSelection sets them all to one value.
        /// </summary>
        GenericSet<IEnumStatus> EnumStatuses { get; set; }

        bool ReadOnly { get; set; }

        ILevel PasswordLevel { get; set; }

        void SetStatusesSelection(bool sel);
    }
}
