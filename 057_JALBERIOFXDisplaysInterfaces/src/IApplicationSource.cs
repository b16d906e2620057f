using JALBERIO.Common.Collections;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents an object that can be used ad status source.
    /// </summary>
    public interface IApplicationSource
    {
        /// <summary>
        /// Gets the identifier of the source.
        /// </summary>
        string SourceID { get; }

        /// <summary>
        /// Gets the complete (sortable and readable) name of the status generator.
        /// </summary>
        /// <value>The complete name.</value>
        string CompleteName { get; }

        /// <summary>
        /// Gets the available status for the source.
        /// </summary>
        /// <value>The available status.</value>
        GenericSet<IState> AvailableStatuses { get; }
    }
}
