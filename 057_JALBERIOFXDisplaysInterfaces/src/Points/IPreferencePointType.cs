using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Interface for the preference datapoint type.
	/// </summary>
    public interface IPreferencePointType : IPointType
    {
        /// <summary>
        /// Collection of availlable enum preferences for the display.
        /// </summary>
        GenericSet<IPreference> AvailablePreferences { get; }
    }
}
