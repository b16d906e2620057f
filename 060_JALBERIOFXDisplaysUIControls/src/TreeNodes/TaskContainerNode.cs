using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Task collection node used to group tasks exposed by an <see cref="IApplicationButton"/> .
    /// </summary>
    class TaskContainerNode : CustomTreeNode<Common.Collections.GenericSet<JALBERIO.Common.Displays.Buttons.IApplicationTask>>
    {
        #region Private members
        /// <summary>
        /// This records whether the node groups the on-press or the on-release tasks of the button.
        /// </summary>
        private TaskType mTaskType ;
        private JALBERIO.Common.Displays.Buttons.IApplicationButton mAssociatedButton = null;
        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of  the <see cref="TaskContainerNode"/>  class.
        /// </summary>
        /// <param name="associatedButton">The button on whose tasks are managed by this node.</param>
        /// <param name="taskType">Used to detect collection type, On press or On release.</param>
        /// <param name="taskCollection">The task collection to be displayed.</param>
        /// <param name="text">The node Text.</param>
        public TaskContainerNode(JALBERIO.Common.Displays.Buttons.IApplicationButton associatedButton, TaskType taskType, Common.Collections.GenericSet<JALBERIO.Common.Displays.Buttons.IApplicationTask> taskCollection, string text)
            : base(taskCollection)
        {
            this.Text = text;
            // Both image keys are the same, so the icon does not change when the node is selected.
            this.ImageKey = "folder";
            this.SelectedImageKey = ImageKey;
            mTaskType = taskType;
            mAssociatedButton = associatedButton;
        }
        #endregion

        #region Public members

        internal TaskType TaskType
        {
            get {return mTaskType;}		
        }
		
        /// <summary>
        /// Gets the button on whose <see cref="ITask"/> Sub_node is related.
        /// </summary>
        public JALBERIO.Common.Displays.Buttons.IApplicationButton AssociatedButton
        {
            get{return mAssociatedButton;}
        }
        #endregion

    }
}
