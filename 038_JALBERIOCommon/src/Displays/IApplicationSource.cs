using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Represents an item that can produce an <see cref="JALBERIO.Common.Types.IState"/> to trigger other devices
    /// <br></br>
    /// This is the base interface for <see cref="JALBERIO.Common.Displays.Pages.IPage"/>, <see cref="JALBERIO.Common.Displays.Leds.ILedCondition"/> and
    /// <see cref="JALBERIO.Common.Displays.Folders.IEnableCondition"/>, this mean than these items work as a producer or consumer.
    /// For example a <see cref="JALBERIO.Common.Displays.Pages.IPage"/> works as a producer of <see cref="JALBERIO.Common.Types.IState"/> in this way the user can configure the timeout title plugin or
    /// switch to a different page at a specific state. On the other hand the <see cref="JALBERIO.Common.Displays.Folders.IFolder"/> is a consumer in order to know when the folder may be displayed
    /// to the user.
    /// </summary>
    public interface IApplicationSource
    {
        /// <summary>
        /// Gets the source identifier
        /// </summary>
        string SourceID
        {
            get;
        }

        /// <summary>
        /// Gets the source identifier in external file format (that is the name given by the user).
        /// </summary>
        string CompleteName
        {
            get;
        }

        /// <summary>
        /// Gets the states that this item can generate
        /// </summary>
        ObservableSet<IState> AvailableStatuses
        {
            get;
        }
    
    }
}
