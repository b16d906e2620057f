using System;
using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Logical representation of a preference, composed with a preference Id a
	/// preference label (not used in majority of displays) and a collection of
	/// supported statuses.
	/// </summary>
    public interface IPreference : IDisplayItem, IComparable
    {
        /// <summary>
        /// F83 dependent unique identifier for Preferences.
        /// </summary>
        int Id { get; }
        /// <summary>
        /// Preference name.
        /// </summary>
        string Name { get; }
        /// <summary>
        /// Indicates whether preference is used or not.
        /// </summary>
        bool InUse { get; }
        /// <summary>
        /// Preference supported statuses.
        /// </summary>
        GenericSet<IEnumStatus> PreferenceStatuses { get; }
    }
}
