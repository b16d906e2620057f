using System;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Interface for a System
	/// </summary>
    public interface ISystem : IDisplayItem, IComparable
    {
        /// <summary>
        /// F83 dependent unique identifier for projects.
        /// </summary>
        int Id { get; }
        /// <summary>
        /// System name.
        /// </summary>
        string Name { get; }
        /// <summary>
        /// Maximum system limit (for systems defined in a project)
        /// </summary>
        double Max { get; }
        /// <summary>
        /// Minimum system limit (for systems defined in a project)
        /// </summary>
        double Min { get; }
        /// <summary>
        /// Indicates is a system definition has been already in use or not.
        /// </summary>
        bool InUse { get; }
    }
}
