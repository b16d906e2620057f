/*
 * Carries an account command to its handlers: the command type goes to the base class, and the
 * source account and an optional new item name are fixed at construction.
 */
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;

namespace JALBERIO.FX.Displays.UI.Controls
{
    //
    //  Carries the information related to the account the user has selected
    //  (like account name, account path etc)
    //
    public class AccountEventArgs: CommandEventArgs
    {
        #region Construction

        public AccountEventArgs(CommandType commandType): base(commandType)
        {
        }

        public AccountEventArgs(CommandType commandType, IAccount account): base(commandType)
        {
            mAccount = account;
        }

        /// <summary>
        /// Chains to the two-argument constructor so the account is stored first; the shorter
        /// constructors leave the new name null.
        /// </summary>
        public AccountEventArgs( CommandType commandType, IAccount account, string newItemName )
            : this( commandType, account )
        {
            mNewItemName = newItemName;
        }

        #endregion

        #region Properties

        public IAccount Account
        {
            get { return mAccount; }
        }

        /// <summary>
        /// Only way to set the target account, which stays null until called; the internal
        /// TargetAccount reads it back, so only this assembly sees it.
        /// </summary>
        public void SetTargetAccount( IAccount account )
        {
            mTargetAccount = account;
        }

        internal IAccount TargetAccount
        {
            get { return mTargetAccount; }
        }

        public string NewItemName
        {
            get { return mNewItemName; }
        }

        #endregion

        #region Fields

        private IAccount            mAccount;
        private IAccount            mTargetAccount;
        private string              mNewItemName;
        #endregion
    }
}
