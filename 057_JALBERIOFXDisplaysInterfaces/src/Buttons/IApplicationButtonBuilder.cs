/*
 * Builds application buttons and tasks for use in an IDisplayApplication.
 */
using JALBERIO.Common;
using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
    /// <summary>
    /// Represents an IApplicationButton builder.
    /// </summary>
	public interface IApplicationButtonBuilder : IBuilder
	{
        /// <summary>
        /// The set lists the physical buttons bound to the new application button.
        /// </summary>
        IApplicationButton CreateApplicationButton(GenericSet<IButton> bList);        
        
        /// <summary>
        /// Wraps a firmware task so it can be attached to a button.
        /// </summary>
        IApplicationTask CreateApplicationTask(ITask tsk);
	}
}
