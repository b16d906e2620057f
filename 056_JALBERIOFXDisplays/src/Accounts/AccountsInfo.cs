/*
 * Holds the account limits a display supports and its password levels: maximum accounts, user-name
 * length, password length and password type. All of them are fixed by the constructor and exposed
 * read-only. The constants give the XML names, the first region for the display's descriptor and
 * the second for the Accounts/Account elements of an application file, which the display
 * application parser reads and writes. GetLevel searches the level set by id.
 */
using System;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Accounts
{
    [Serializable]
    public class AccountsInfo : IAccountsInfo
    {
        #region Xml descriptor Fields
        public const string ACCOUNTSINFO_NODE = "AccountsInfo";
        public const string A_ACCOUNTSINFO_MAX_ACCOUNTS = "MaxAccounts";
        public const string A_ACCOUNTSINFO_MAX_USERNAME_LENGTH = "MaxUserNameLength";
        public const string A_ACCOUNTSINFO_PASSWORD_LENGTH = "PasswordLength";
        public const string A_ACCOUNTSINFO_PASSWORD_TYPE = "PasswordType";
        /// <summary>
        /// A path for SelectNodes, not a single element name: each Level under Levels.
        /// </summary>
        public const string LEVEL_NODE = "Levels/Level";
        public const string A_LEVEL_ID = "ID";
        public const string A_LEVEL_NAME = "Name";
        #endregion

        #region Application descriptor Fields
        public const string APD_ACCOUNTS = "Accounts";
        public const string APD_ACCOUNT = "Account";
        public const string APD_ACCOUNT_NAME = "Name";
        public const string APD_ACCOUNT_USERNAME = "UserName";
        public const string APD_ACCOUNT_PASSWORD = "Password";
        public const string APD_ACCOUNT_LEVEL = "LevelId";
        #endregion

        private int _maxAccounts;
        private int _maxUserNameLength;
        private int _passwordLength;
        private AccountPasswordTypeEnum _passwordType;
        /// <summary>
        /// The set passed to the constructor is kept by reference, not copied, so SupportedLevels
        /// hands out that same set.
        /// </summary>
        private ObservableSet<ILevel> _supportedLevels;

        internal AccountsInfo(int maxAccounts, int maxUserNameLength, int passwordLength, AccountPasswordTypeEnum passwordType, ObservableSet<ILevel> levels)
        {
            _maxAccounts = maxAccounts;
            _maxUserNameLength = maxUserNameLength;
            _passwordLength = passwordLength;
            _passwordType = passwordType;
            _supportedLevels = levels;
        }

        public int MaxAccounts
        {
            get { return _maxAccounts; }
        }

        public int MaxUserNameLength
        {
            get { return _maxUserNameLength; }
        }

        public int PasswordLength
        {
            get { return _passwordLength; }
        }

        /// <summary>
        /// AccountsBuilder scans this set for the lowest id above 0 to pick a new account's level.
        /// </summary>
        public ObservableSet<ILevel> SupportedLevels
        {
            get { return _supportedLevels; }
        }

        /// <summary>
        /// Returns the supported level with this id, or null when the display has none.
        /// </summary>
        public ILevel GetLevel(int id)
        {
            // Parsers call this with ids read from files (LevelId, PwdLevelId and others), so an
            // id the display lacks yields a null level on the item.
            return _supportedLevels.Find(delegate(ILevel level) { return level.Id == id; });
        }

        public AccountPasswordTypeEnum PasswordType
        {
            get { return _passwordType; }
        }
    }
}
