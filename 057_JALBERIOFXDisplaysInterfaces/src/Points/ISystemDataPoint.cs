using JALBERIO.FX.Displays.Interfaces.Accounts;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Interface for a ISystem datapoint
	/// </summary>
    public interface ISystemDataPoint : IDataPoint
    {
        /// <summary>
        /// Reference of the selected ISystem in the application.
        /// </summary>
        ISystem ReferencedItem { get; set; }
        /// <summary>
        /// Maximum limit (viewable).
        /// </summary>
        double Max { get; set; }
        /// <summary>
        /// Minimum limit(viewable).
        /// </summary>
        double Min { get; set; }
        /// <summary>
        /// Validity range minimum for the datapoint.
        /// </summary>
        double ValidityRangeMin { get; }
        /// <summary>
        /// Validity range maximum for the datapoint.
        /// </summary>
        double ValidityRangeMax { get; }

        /// <summary>
        /// Determines the password level for displaying DataPoint
        /// </summary>
        ILevel PasswordLevel { get; set; }
    }
}
