/*
 * Tree node wrapping an application task; it shows the inner task's Name and uses the "task" image
 * key whether selected or not.
 */
using JALBERIO.Common.Displays.Buttons;
using F = JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    internal class TaskNode : CustomTreeNode<IApplicationTask>
    {
        internal TaskNode(IApplicationTask task)
            : base(task)
        {
            this.Text = task.Task.Name;
            ImageKey = "task";
            SelectedImageKey = "task";
        }
    }

}
