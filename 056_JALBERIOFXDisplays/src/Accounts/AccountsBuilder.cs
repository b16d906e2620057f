using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Utilities.Collections;

namespace JALBERIO.FX.Displays.Accounts
{
    /// <summary>
    /// Creates the accounts of a display application: a free user name, an empty password and
    /// the lowest password level above 0 the display supports. The name takes the next
    /// free account index.
    /// </summary>
    [Serializable]
    public class AccountsBuilder : IAccountsBuilder
    {
        private DisplayApplication _dispApp;

        internal AccountsBuilder(IDisplayApplication displayApp)
        {
            _dispApp = (DisplayApplication)displayApp;
        }

        public IAccount CreateAccount()
        {
            IAccountsInfo info = _dispApp.Display.AccountsInfo;
            ILevel level = null;
            foreach (ILevel supported in info.SupportedLevels)
            {
                if (supported.Id > 0 && (level == null || supported.Id < level.Id))
                {
                    level = supported;
                }
            }
            if (level == null)
            {
                level = info.GetLevel(0);
            }

            string userName = "User" + _dispApp.NextAccountsIndex;
            if (info.MaxUserNameLength > 0 && userName.Length > info.MaxUserNameLength)
            {
                userName = userName.Substring(0, info.MaxUserNameLength);
            }

            Account account = new Account(userName, userName, String.Empty, level, _dispApp);
            account.PasswordLevelChanged += new EventHandler<NotifyCollectionEventArgs>(_dispApp.acc_PasswordLevelChanged);
            return account;
        }
    }
}
