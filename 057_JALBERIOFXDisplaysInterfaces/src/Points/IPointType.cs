namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Interface for a datapoint type.
	/// </summary>
    public interface IPointType
    {
        /// <summary>
        /// Point type id.
        /// </summary>
        PointTypeEnum Id { get; }
        /// <summary>
        /// Point type name.
        /// </summary>
        string Name { get; }
    }
}
