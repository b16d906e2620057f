using System;
using System.ComponentModel;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Thisnterface is exposed by the controls able to manipulate the <see cref="IAccount "/> from
    /// an account panel.
    /// </summary>
    public interface IAccountEditor : IEditor, ISupportInitialize, IContentReplace
    {

        #region Action members

        /// <summary>
        /// This method is used to set the content of the user interface.
        /// </summary>
        /// <param name="accountLevels">The available account levels.</param>
        /// <param name="accountInfo">The <see cref="IAccountsInfo"/> .</param>
        /// <param name="charactersInfo">The <see cref="ICharactersInfo"/> .</param>
        void SetContents(GenericSet<ILevel> accountLevels, IAccountsInfo accountInfo, ICharactersInfo charactersInfo);

        #region Property members 
		
        /// <summary>
        /// Gets/Sets the currently setted account name text.
        /// </summary>
        string AccountName
        {
            // This holds the text as currently entered, which has not necessarily been validated.
            get;
            set;
        }

        /// <summary>
        /// Gets/Sets the currently setted user name text.
        /// </summary>
        string UserName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets/Sets the currently setted password text.
        /// </summary>
        string Password
        {
            // This holds the password text as shown in the editor.
            get;
            set;
        }

        /// <summary>
        /// Gets/Sets the currently setted account level.
        /// </summary>
        ILevel AccountLevel
        {
            get;
            set;
        }

        /// <summary>
        /// Gets/Sets the value that indicates if a user can change the currently account level chosen.
        /// </summary>
        bool AccountLevelEnabled
        {
            // This decides whether the level can be changed. Visibility is controlled separately
            // by SetAccountLevelVisible.
            get;
            set;
        }

        /// <summary>
        /// Sets the value that indicates if account level editing features are available to the user.
        /// </summary>
        /// <param name="state">The value to set.</param>
        void SetAccountLevelVisible(bool state);

        #endregion

        #endregion
        #region Events members

        /// <summary>
        /// Raised when account status changes.
        /// </summary>
        event EventHandler StatusChanged;

        /// <summary>
        /// Raised when user change the account name.
        /// </summary>
        event EventHandler AccountNameChanged;

        /// <summary>
        /// Raised when the user updates the user name.
        /// </summary>
        event EventHandler UserNameChanged;

        /// <summary>
        /// Used to activate or deactivate the UserName validation against repetitions.
        /// </summary>
        /// <param name="state">The value  to set.</param>
        void ValidateUserName(bool state);

        /// <summary>
        /// Used to activate or deactivate the Password validation against repetitions.
        /// </summary>
        /// <param name="state">The value to set.</param>
        void ValidatePassword(bool state);

        /// <summary>
        /// Resets the currently displayed contents.
        /// </summary>
        void ResetContent();

        /// <summary>
        /// Gets the valid status for the displayed content.
        /// </summary>
        bool HasErrors { get; }
        #endregion


    }
}
