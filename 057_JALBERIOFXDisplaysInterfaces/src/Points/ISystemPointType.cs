using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Interface for the system datapoint type.
	/// </summary>
    public interface ISystemPointType : IPointType
    {
        /// <summary>
        /// Collection of availlable systems for the display handled by an external module.
        /// </summary>
        GenericSet<ISystem> AvailableSystemItems { get; }
    }
}
