using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Accounts
{
	public interface IAccountsInfo
	{
        /// <summary>
        /// Total number of accounts supported.
        /// </summary>
		int MaxAccounts
		{
			get;
		}

        /// <summary>
        /// Account user name maximum length in characters.
        /// </summary>
		int MaxUserNameLength
		{
			get;
		}

        /// <summary>
        /// Password length (number of digits)
        /// </summary>
		int PasswordLength
		{
			get;
		}

        /// <summary>
        /// Gets all password levels supported.
        /// </summary>
        ObservableSet<ILevel> SupportedLevels
        {
            get;
        }

        /// <summary>
        /// Looks up a level by its numeric Id as defined by ILevel.Id.
        /// </summary>
        ILevel GetLevel(int id);

        /// <summary>
        /// Gets password type.
        /// </summary>
        AccountPasswordTypeEnum PasswordType
        {
            get;
        }
	}
}
