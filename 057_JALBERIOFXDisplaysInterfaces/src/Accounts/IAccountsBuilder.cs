using JALBERIO.Common;

namespace JALBERIO.FX.Displays.Interfaces.Accounts
{
    /// <summary>
    /// Represents an IAccount builder.
    /// </summary>
    public interface IAccountsBuilder : IBuilder
    {
        /// <summary>
        /// Creates an account with all defeault values.
        /// </summary>
        IAccount CreateAccount();
    }
}
