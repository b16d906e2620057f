using System;

namespace JALBERIO.Utilities.Workflows
{
    /// <summary>
    /// Raised by a workflow container when the user moves to the next or the previous step.
    /// </summary>
    public class WorkflowEventsArgs<T> : EventArgs
    {
    }
}
