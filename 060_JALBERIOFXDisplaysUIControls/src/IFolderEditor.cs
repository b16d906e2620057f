using System;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Thisnterface is exposed by the controls able to handle an <see cref="IFolder"/> in its
    /// completeness but without its inner pages.
    /// </summary>
    public interface IFolderEditor : IEditor, System.ComponentModel.ISupportInitialize, IContentReplace
    {
        #region Action members

        #region Information members 
		
        #region Init state members 
	
        /// <summary>
        /// This method is used to prepare the user interface to organize a folder.
        /// </summary>
        /// <param name="conditions">The collection of <see cref="IEnableCondition"/> instances associated to the application.</param>
        /// <param name="accountLevels">The collection of <see cref="ILevel"/> instances associated to the application.</param>
        /// <param name="buttons">The collection of <see cref="IButton"/> instances associated to the application.</param>
        /// <param name="charactersInfo">Objects containing length features for Folder name and menu.</param>
        /// <param name="folderMenuNameMaxLength">The maximum length for folderMenu field.</param>
        void SetContents(GenericSet<IEnableCondition> conditions, GenericSet<ILevel> accountLevels, GenericSet<IButton> buttons, ICharactersInfo charactersInfo, int folderMenuNameMaxLength);

        #region Events members 
		
        /// <summary>
        /// Raised when inactive buttons choice changes it values.
        /// </summary>
        event EventHandler<ButtonSelectionEventArgs> ButtonSelected;

        /// <summary>
        /// Raised when inactive buttons are unselected. 
        /// </summary>
        event EventHandler<ButtonSelectionEventArgs> ButtonUnSelected;

        /// <summary>
        /// Raised when enabling condition editor changes its values.
        /// </summary>
        event EventHandler EnabledConditionChanged;

        /// <summary>
        /// Raised when account level changes its values.
        /// </summary>
        event EventHandler AccountLevelChanged;
		
        /// <summary>
        /// Raised when Validable status changes. 
        /// </summary>
        event EventHandler StatusChanged;
		
        #endregion 
        #endregion

        #region State/Sata members 

        #region Property members with reference member support 
		
        /// <summary>
        /// Gets/Sets the contents of FolderName edit.
        /// </summary>
        string FolderName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets / Sets the contents of FolderMenu text box.
        /// </summary>
        string FolderMenuName
        {
            get;
            set;
        }

        /// <summary>
        /// Get / Sets the value that indicates if a folder has to be linked to main folder.
        /// </summary>
        bool LinkToMenu
        {
            // SetLinkToMenuEnabled controls whether the user can change this value.
            get;
            set;
        }

        /// <summary>
        /// Gets / Sets the selected account level.
        /// </summary>
        ILevel AccountLevel
        {
            get;
            set;
        }

        /// <summary>
        /// Gets / Sets the selected <see cref="IEnableCondition"/>.
        /// </summary>
        IEnableCondition EnableCondition
        {
            // The value should come from the conditions passed to SetContents. Call
            // RefreshConditions when that list changes.
            get;
            set;
        }


        #endregion
        #region Action members 

        /// <summary>
        /// Sets the specified <see cref="GenericSet{IButton}"/>  as source for InactiveButton selection.
        /// </summary>
        /// <param name="buttons">The new source for <see cref="BindingSource"/> that handles 
        /// InactiveButton selection.</param>
        void SetInactiveButtons(GenericSet<IButton> buttons);

        /// <summary>
        /// This method is used to force a certain value to LinkToMenu checkbox.
        /// </summary>
        /// <param name="enabled">The value to set.</param>
        void SetLinkToMenuEnabled(bool enabled);

        /// <summary>
        /// This method is used to enable or disable inactive button user's interface.
        /// </summary>
        /// <param name="enabled">The value to set.</param>
        void SetInactiveButtonsVisible(bool enabled);

        /// <summary>
        /// This method is used to set account level edit state to enable or disable.
        /// </summary>
        /// <param name="enabled">The value to set.</param>
        void SetAccountLevelEnabled(bool enabled);

        /// <summary>
        /// This method is used to control the visfibility state for account level.
        /// </summary>
        /// <param name="state">The value to set.</param>
        void SetAccountLevelVisible(bool state);

        /// <summary>
        /// This method is used to enable/disable the ability to set an <see cref="IFolderEditor"/> condition.
        /// </summary>
        /// <param name="enabled">The value to set.</param>
        void SetEnablingConditionEnabled(bool enabled);

        /// <summary>
        /// Sets the validity of <see cref="IFolder"/> FolderMenu member.
        /// </summary>
        /// <param name="state">The state to set.</param>
        void ValidateFolderMenuName(bool state);

        /// <summary>
        /// This method is used to refresh the <see cref="IEnableCondition"/> choice list.
        /// </summary>
        /// <remarks>
        /// This method is used when a <see cref="IEnableCondition"/> choice list is changed.
        /// </remarks>
        void RefreshConditions();

        /// <summary>
        /// This method is to syncronize account levels.
        /// </summary>
        void SyncronizeAccountLevels();
        #endregion



        #endregion

		
        #endregion
		
        #endregion
#region Init members
		
        /// <summary>
        /// Gets the status of user choose.
        /// </summary>
        bool HasErrors { get; }
		
        #endregion

        /// <summary>
        /// This hides or shows the menu name input. It is separate from ValidateFolderMenuName.
        /// </summary>
        void SetMenuNameVisible(bool visible);
    }
}
