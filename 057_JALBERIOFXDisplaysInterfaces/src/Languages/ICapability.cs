using System;

namespace JALBERIO.FX.Displays.Interfaces.Languages
{
    /// <summary>
    /// Represents a capability.
    /// </summary>
    public interface ICapability : IComparable
    {
        /// <summary>
        /// Gets the id.
        /// </summary>
        int Id { get; }

        /// <summary>
        /// Gets the description.
        /// </summary>
        string Description { get; }
    }
}
