using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Accounts;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// IPreference datapoint interface, composed of an IPreference reference
	/// and a collection of statuses renamed.
	/// </summary>
	public interface IPreferenceDataPoint : IDataPoint
	{
        /// <summary>
        /// Preference reference...set on the run when a particular IPreference
        /// has been already selected.
        /// </summary>
        IPreference ReferencedItem { get; set; }
        /// <summary>
        /// Collection of statuses renamed.
        /// </summary>
        GenericSet<IEnumStatus> RenamedStatuses { get; set; }
        /// <summary>
        /// Count of the renamed statuses currently showing in the label that
        /// has not been already renamed (it appears as Status#)
        /// </summary>
		int CountAssociatedStates { get; }

        /// <summary>
        /// Determines the password level for displaying DataPoint
        /// </summary>
        ILevel PasswordLevel { get; set; }
	}
}
