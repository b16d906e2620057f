using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces.Pages
{
    /// <summary>
    /// Represents one of the available timeout values.\n
    /// The IState value in this class should represent the number of seconds of the timeout.
    /// </summary>
    public interface ITimeout : IState
    {
        /// <summary>
        /// IsDefault marks the timeout used when none is chosen; the state value is in seconds.
        /// </summary>
        bool IsDefault { get; }

        int Id { get; }
    }
}
