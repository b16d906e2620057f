namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Interface for the logical representation of a datapoint, composed for a unit label,
    /// a name label and a value label.
	/// </summary>
    public interface INumericPoint : IPoint
    {
        /// <summary>
        /// Point UoM label associated, it could be point UoM Label or if alternate representation,
        /// alternate representation UoM label.
        /// </summary>
        ILocalizedLabel UoMLabel { get; }
    }
}
