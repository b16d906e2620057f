/*
 * A builder that creates an application button from a set of physical buttons and wraps an ITask
 * as an application task.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Buttons
{
    public interface IApplicationButtonBuilder : IBuilder
    {
        IApplicationButton CreateApplicationButton(ObservableSet<IButton> bList);
        IApplicationTask   CreateApplicationTask( ITask tsk );
    }
}
