using JALBERIO.Common.Interfaces;
using JALBERIO.FX.Displays.Interfaces.Buttons;
using F = JALBERIO.FX.Displays.Interfaces.Folders;
using JALBERIO.FX.Displays.Interfaces.Pages;
using JALBERIO.FX.Displays.Interfaces.Dashboard.Recipe;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Tree node for an application task; shows the task name with the "task" image.
    /// </summary>
    internal class TaskNode : CustomTreeNode<IApplicationTask>
    {
        internal TaskNode(IApplicationTask task)
            : base(task)
        {
            // Requires task and task.Task to be non-null, as the name is read immediately.
            this.Text = task.Task.Name;
            ImageKey = "task";
            SelectedImageKey = "task";
        }
    }

}
