using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Accounts
{
    /// <summary>
    /// Represents a set of informations about IAccount.
    /// </summary>
    public interface IAccountsInfo
    {
        /// <summary>
        /// Device limits that new accounts must respect; PasswordLength is a fixed length, not a
        /// maximum.
        /// </summary>
        int MaxAccounts { get; }

        int MaxUserNameLength { get; }
        
        int PasswordLength { get; }

        GenericSet<ILevel> SupportedLevels { get; }

        /// <summary>
        /// Looks up a level of SupportedLevels by its Id.
        /// </summary>
        ILevel GetLevel(int id);

        AccountPasswordTypeEnum PasswordType { get; }
    }
}
