using System;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// Point type for preferences
    /// </summary>
    [Serializable()]
    public class PreferencePointType: PointType, IPreferencePointType
    {
        /// <summary>
        /// Set of availabale preferences for this type of point
        /// </summary>
        private ObservableSet<IPreference> _preferences = null;

        /// <summary>
        /// Constructs an enumerative point type (preference) suppling the information about the preferences
        /// </summary>
        /// <param name="id">Internal id of the point type</param>
        /// <param name="name">Name of the point type</param>
        /// <param name="pref">Preference to associate at this point type</param>
        /// <param name="FirmwareCode"> Firmware Code of the PointType</param>
        internal PreferencePointType(int id, string name, int FirmwareCode, ObservableSet<IPreference> pref): base(id, name, FirmwareCode) 
        {
            // Kept by reference. A null set here makes AvailablePreferences null and makes
            // GetPreference throw.
            _preferences = pref;
        }

        /// <summary>
        /// Gets the set of preferences available for this point type
        /// </summary>
        public ObservableSet<IPreference> AvailablePreferences
        {
            get
            {
                return _preferences;
            }
        }
        /// <summary>
        /// Gets a specific preference based on its id
        /// </summary>
        /// <param name="id">Id of the preference</param>
        /// <returns>IPreference object</returns>
        internal IPreference GetPreference(int id)
        {
            // Returns the first preference with the given id, or null when none matches.
            return _preferences.Find(delegate(IPreference p) { return p.Id == id; });
        }
    }
}
