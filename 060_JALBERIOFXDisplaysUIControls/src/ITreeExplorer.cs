using System.ComponentModel;


namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is used to expose the common behaviours of a tree organized UI explorer.
    /// </summary>
    /// <typeparam name="TContent">The organized type.</typeparam>
    /// <typeparam name="TEventArg">The inherited EventArgs for Events associated with this interface.</typeparam>
    /// <remarks>
    /// This interface is mainly used to organize folders and pages  in the same way, exposing
    /// the reference type they should inspect and common Events.
    /// </remarks>
    public interface ITreeExplorer<TContent, TEventArg> : IEditor, ISupportInitialize where TEventArg : System.EventArgs
    {
        #region In/Out members

        #region Information members

        #region Events 

        /// <summary>
        /// Raised when a user command is going to be executed.
        /// </summary>
        event System.EventHandler<TEventArg> PreviewUserCommand;

        /// <summary>
        /// Raised when a user command is executed.
        /// </summary>
        event System.EventHandler<TEventArg> UserCommand;

        /// <summary>
        /// Raised when a Move operation is about to be executed.
        /// </summary>
        event System.EventHandler<MoveCommandEventArgs> PreviewMoveCommand;

        /// <summary>
        /// Raised when a Move is executed.
        /// </summary>
        event System.EventHandler<MoveCommandEventArgs> MoveCommand;
		
        #endregion 
		
        #endregion
        #region Init members

        #region Events 

        #endregion 
		
        #endregion
        #region Action members

        #region Commands 
		

        #endregion
        /// <summary>
        /// Sets the content of the current  tree 
        /// </summary>
        /// <param name="content">The reference type whose properties we want to expose.</param>
        /// <remarks>
        /// This method is used to organize folders and pages subtrees exposing its 
        /// associated common behaviours.
        /// </remarks>
        void SetContent(TContent content);

        /// <summary>
        /// Updates the currently displayed contents.
        /// </summary>
        /// <remarks>
        /// Updates the currently displayed contents only if some exposed properties
        /// of reference type have changed. It is used to refresh current state of 
        /// associated user interface.
        /// </remarks>
        void UpdateContents();

        /// <summary>
        /// Selects programmatically a node in an ApplicationItem tree.
        /// </summary>
        /// <param name="item">The item to select.</param>
        /// <remarks>
        /// This method is used to restore the selected node after a page selection
        /// for association.
        /// </remarks>
        void UpdateSelectedItem(object item);

        #region Out methods 
		

        #endregion

        #endregion
        #region Delegated methods 
			
        #endregion 

        #endregion
    }
}
