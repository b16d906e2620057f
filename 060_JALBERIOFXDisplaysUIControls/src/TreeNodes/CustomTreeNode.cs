namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    using System;

    /// <summary>
    /// Defines a custom TreeNode object that can store associated data.
    /// </summary>
    /// <typeparam name="T">Type of the data that gets associated with the node.</typeparam>
    internal class CustomTreeNode<T> : System.Windows.Forms.TreeNode
    {
        #region Fields

        /// <summary>
        /// Stores the associated item.
        /// </summary>
        private T mAssociatedItem = default(T);

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        /// <param name="associatedItem">Object to associate with the tree node.</param>
        public CustomTreeNode(T associatedItem)
        {
            // The item is fixed at construction and cannot be replaced afterwards.
            this.mAssociatedItem = associatedItem;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the item associated with the tree node.
        /// </summary>
        public T AssociatedItem
        {
            get
            {
                // Returns default(T) only if the node was built with it; no null check is made.
                return this.mAssociatedItem;
            }
        }

        #endregion
    }
}
