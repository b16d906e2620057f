/*
 * Connects the accounts explorer and the account editor to the display application's account list.
 * Explorer commands are first vetted in PreviewUserCommand and then carried out in UserCommand.
 * Selecting an account loads its fields into the editor, and each editor StatusChanged writes them
 * back to that account. AccountListChanged follows list and level changes, AccountsCreated follows
 * the first account added, and AccountsDeleted follows the last one removed.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.FX.Displays.UI.Controls;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Accounts section: adds, removes and renames accounts and edits the one selected.
    /// </summary>
    internal class AccountsPresenter : PresenterBase
    {
        private IDisplayApplication mApplication;
        private IAccountsExplorer mExplorer;
        private IAccountEditor mEditor;
        /// <summary>
        /// The account the editor shows; null while nothing is selected or while the editor is
        /// being filled.
        /// </summary>
        private IAccount mSelectedAccount;

        public event EventHandler AccountListChanged;
        public event EventHandler AccountsCreated;
        public event EventHandler AccountsDeleted;

        public AccountsPresenter(IDisplayApplication displayApplication, IAccountsExplorer explorer, IAccountEditor editor)
        {
            if (displayApplication == null) throw new ArgumentNullException("displayApplication", "Parameter cannot be null.");
            if (explorer == null) throw new ArgumentNullException("explorer", "Parameter cannot be null.");
            if (editor == null) throw new ArgumentNullException("editor", "Parameter cannot be null.");

            mApplication = displayApplication;
            mExplorer = explorer;
            mEditor = editor;

            mExplorer.SetContent(displayApplication);
            mExplorer.PreviewUserCommand += mExplorer_PreviewUserCommand;
            mExplorer.UserCommand += mExplorer_UserCommand;
            mExplorer.ItemRenamed += mExplorer_ItemRenamed;

            mEditor.SetContents(displayApplication.AvailablePasswordLevels, displayApplication.Display.AccountsInfo, displayApplication.Display.CharactersInfo);
            mEditor.StatusChanged += mEditor_StatusChanged;
            mEditor.ShowBanner();
        }

        void mExplorer_PreviewUserCommand(object sender, AccountEventArgs e)
        {
            // Add is allowed only below the display's limit: with MaxAccounts 8 and 8 accounts it
            // is refused. Commands not named here keep the CanExecute they arrived with.
            if (e.CommandType == CommandType.Add) e.CanExecute = mApplication.Accounts.Count < mApplication.Display.AccountsInfo.MaxAccounts;
            if (e.CommandType == CommandType.Remove) e.CanExecute = (e.Account != null);
            if (e.CommandType == CommandType.Rename) e.CanExecute = (e.Account != null);
            if (e.CommandType == CommandType.Select) e.CanExecute = true;
        }

        void mExplorer_UserCommand(object sender, AccountEventArgs e)
        {
            switch (e.CommandType)
            {
                case CommandType.Add:
                    // Counted before the add, so AccountsCreated fires only when the list goes
                    // from 0 to 1.
                    bool first = mApplication.Accounts.Count == 0;
                    IAccount account = mApplication.BuildersPool.GetBuilder<IAccountsBuilder>().CreateAccount();
                    mApplication.Accounts.Add(account);
                    e.SetTargetAccount(account);
                    e.CanExecute = true;
                    OnChanged(AccountListChanged);
                    if (first) OnChanged(AccountsCreated);
                    break;

                case CommandType.Remove:
                    mApplication.Accounts.Remove(e.Account);
                    e.SetTargetAccount(e.Account);
                    e.CanExecute = true;
                    // Clears the selection and shows the editor banner, since the removed account
                    // may have been the one being edited.
                    Select(null);
                    OnChanged(AccountListChanged);
                    // AccountsDeleted fires only when this removal empties the list.
                    if (mApplication.Accounts.Count == 0) OnChanged(AccountsDeleted);
                    break;

                case CommandType.Select:
                    Select(e.Account);
                    e.CanExecute = true;
                    break;
            }
        }

        void mExplorer_ItemRenamed(object sender, AccountEventArgs e)
        {
            if (e.Account == null) return;
            e.Account.Name = e.NewItemName;
            // Keeps the editor's name field in step when the renamed account is the one being
            // edited.
            if (e.Account == mSelectedAccount)
                mEditor.AccountName = e.NewItemName;
        }

        private void Select(IAccount account)
        {
            // Cleared first and set only after EndInit, so a StatusChanged raised while the fields
            // load returns early instead of copying half-loaded values into an account.
            mSelectedAccount = null;
            if (account == null)
            {
                mEditor.ResetContent();
                mEditor.ShowBanner();
                return;
            }
            mEditor.BeginInit();
            mEditor.HideBanner();
            mEditor.AccountName = account.Name;
            mEditor.UserName = account.UserName;
            mEditor.Password = account.Password;
            mEditor.AccountLevel = account.Level;
            mEditor.EndInit();
            mSelectedAccount = account;
        }

        /// <summary>
        /// Copies every editor field into the selected account, raises AccountListChanged only when
        /// the level differs, then refreshes the explorer entry.
        /// </summary>
        void mEditor_StatusChanged(object sender, EventArgs e)
        {
            if (mSelectedAccount == null) return;
            mSelectedAccount.Name = mEditor.AccountName;
            mSelectedAccount.UserName = mEditor.UserName;
            mSelectedAccount.Password = mEditor.Password;
            if (mSelectedAccount.Level != mEditor.AccountLevel)
            {
                mSelectedAccount.Level = mEditor.AccountLevel;
                OnChanged(AccountListChanged);
            }
            mExplorer.UpdateSelectedItem(mSelectedAccount);
        }

        private void OnChanged(EventHandler handler)
        {
            if (handler != null) handler(this, EventArgs.Empty);
        }

        public override bool HasErrors
        {
            // The section reports errors exactly when the editor does.
            get { return mEditor.HasErrors; }
        }

        public override string Name
        {
            get { return "Accounts"; }
        }

        /// <summary>
        /// Refills the explorer from the application and empties the editor behind its banner.
        /// </summary>
        public override void Reload()
        {
            mExplorer.SetContent(mApplication);
            mEditor.ResetContent();
            mEditor.ShowBanner();
        }
    }
}
