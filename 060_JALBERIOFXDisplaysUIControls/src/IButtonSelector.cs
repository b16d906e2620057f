using System;
using System.ComponentModel;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is used to expose the common behaviours of a tree organized on buttons
    /// with the possibility of choose them.
    /// </summary>
    public interface IButtonSelector : ISupportInitialize
    {
	
        #region Action members
        #region Information members 	

        #region Action members 

        /// <summary>
        /// This method is used to organize buttons associated to an application.
        /// </summary>
        /// <param name="displayApplication"><see cref="IDisplayApplication"/> , and related to the button to modify or to create.</param>
        void SetContent(IDisplayApplication displayApplication);
        #region Property members 
	
        /// <summary>
        /// Gets/Sets the selected buttons.
        /// </summary>
        GenericSet<IButton> SelectedButtons
        {
            // The selection can hold several buttons.
            get;
            set;
        }
	

		
        #endregion

        #endregion
        #region Events 

        /// <summary>
        /// Raised when the button or the buttons  displayed are changed.
        /// </summary>
        event EventHandler ButtonSelectionChanged;

        /// <summary>
        /// Raised when an error has occurred in button selection.
        /// </summary>
        event EventHandler<ButtonSelectorEventArgs> SelectionError;
		
        #endregion
        #endregion
        #region Init members 
		
        /// <summary>
        /// Gets the value that tells if the last selection is valid.
        /// </summary>
        bool IsValid { get; }

        /// <summary>
        /// Gets/Sets the value that tells if explorer is editable, allowing users 
        /// to choose an <see cref="IButton"/>.
        /// </summary>
        bool IsEditable { get;set; }

        #endregion


        /// <summary>
        /// This method is used to set programmatically the button to associate to reload associated tasks.
        /// </summary>
        /// <param name="button">The <see cref="IApplicationButton"/> to associate.</param>
        void SetApplicationButton(IApplicationButton button);

        #endregion

    }
}
