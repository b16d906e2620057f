/*
 * Builds the tree for an application button: a button node with two container children, on press
 * and on release, each holding one node per task. GetAssociatedItem maps any of these nodes back
 * to an object, and CreateEventArgument turns that object into ApplicationButtonEventArgs. A
 * container resolves to its button, and a task resolves through its parent container, so both
 * kinds of command target the owning button.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    internal class ApplicationButtonNodeFactory : NodeFactory<ApplicationButtonEventArgs>
    {
        /// <summary>
        /// A button node holds two task containers, on press and on release.
        /// </summary>
        public override TreeNode CreateTreeNode(IDisplay display, object associatedItem)
        {
            IApplicationButton button = associatedItem as IApplicationButton;
            if (button == null)
                return CreateTreeNode(associatedItem);

            ApplicationButtonNode buttonNode = new ApplicationButtonNode(display, button);

            TaskContainerNode onPress = new TaskContainerNode(button, TaskType.OnPress, button.TaskOnPress, "On press");
            AddTaskNodes(button.TaskOnPress, onPress);
            buttonNode.Nodes.Add(onPress);

            TaskContainerNode onRelease = new TaskContainerNode(button, TaskType.OnRelease, button.TaskOnRelease, "On release");
            AddTaskNodes(button.TaskOnRelease, onRelease);
            buttonNode.Nodes.Add(onRelease);

            return buttonNode;
        }

        public void AddTaskNodes(GenericSet<IApplicationTask> tasks, TaskContainerNode taskContainer)
        {
            // Clears first, so a container can be rebuilt after its task set changes without
            // duplicate nodes.
            taskContainer.Nodes.Clear();
            foreach (IApplicationTask task in tasks)
                taskContainer.Nodes.Add(new TaskNode(task));
        }

        public override object GetAssociatedItem(TreeNode node)
        {
            if (node == null) return null;
            if (node is DisplayApplicationNode) return ((DisplayApplicationNode)node).AssociatedItem;
            if (node is ApplicationButtonNode) return ((ApplicationButtonNode)node).AssociatedItem;
            // A container gives back its button, not its task set.
            if (node is TaskContainerNode) return ((TaskContainerNode)node).AssociatedButton;
            if (node is TaskNode) return ((TaskNode)node).AssociatedItem;
            // Any other node type throws instead of returning null.
            throw new NotImplementedException("Item not yet implemented by GetAssocitedItem");
        }

        public override ApplicationButtonEventArgs CreateEventArgument(CommandType commandType, TreeNode node)
        {
            object item = GetAssociatedItem(node);

            if (item == null)
                return new ApplicationButtonEventArgs(commandType);
            if (item is IDisplayApplication)
                return new ApplicationButtonEventArgs(commandType, (IDisplayApplication)item);
            if (item is IApplicationButton)
                return new ApplicationButtonEventArgs(commandType, (IApplicationButton)item);
            if (item is IApplicationTask)
                return new ApplicationButtonEventArgs(commandType, GetAssociatedItem(node.Parent) as IApplicationButton);

            // Reached for an associated item of any other type.
            throw new ArgumentException("Type associated to passed node not supported by CreateEventArgument", "node");
        }

        public override int GetNodeIcon(object associatedItem)
        {
            // Gives -1 for every item.
            return -1;
        }
    }
}
