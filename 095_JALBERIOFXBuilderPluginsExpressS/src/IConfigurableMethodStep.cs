using System;
using System.Linq;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// The step type tells the client which channel handles this step, while Commit and RollBack
    /// report the remote skin host's decision on it.
    /// </summary>
    public interface IConfigurableMethodStep
    {
        /// <summary>
        /// Raised when the local skin host receives the commit message from the remote skin host.
        /// </summary>
        event EventHandler<CfmEventArgs> Commit;

        /// <summary>
        /// Raised when the local skin host receives the roll back message from the remote skin host.
        /// </summary>
        event EventHandler<CfmEventArgs> RollBack;

        /// <summary>
        /// Comunicates  type of the configuration step
        /// </summary>
        eStepType StepType { get; }
    }
}
