using System;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// The EventArgs class used to raise events when the user wants to move a node.
    /// </summary>
    public class MoveCommandEventArgs : EventArgs
    {
        #region Private members

        private object mSource;
        private object mDestination;
        /// <summary>
        /// This starts as false, so a move goes ahead only when a handler sets CanExecute to true.
        /// </summary>
        private bool mCanExecute = false;		
		
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of MoveCommandEventArgs class.
        /// </summary>
        /// <param name="source">The node source.</param>
        /// <param name="destination">The node destination.</param>
        public MoveCommandEventArgs(object source, object destination)
        {
            // Source and destination are stored as given and may be null.
            mSource = source;
            mDestination = destination;
        }
	
        #endregion

        #region Public members

        /// <summary>
        /// Gets the source node.
        /// </summary>
        public object Source
        {
            get {return mSource;}	
        }

        /// <summary>
        /// Gets the destination node.
        /// </summary>
        public object Destination
        {
            get {return mDestination;}	
        }

        /// <summary>
        /// Gets/Sets if the command can be executed.
        /// </summary>
        /// <value>true if cut and paste operation is allowed. False otherwise.</value>
        public bool CanExecute
        {
            get {return mCanExecute;}
            // Handlers of the preview event set this flag to allow or refuse the move.
            set {mCanExecute =value;}
        }
		
        #endregion

    }
}
