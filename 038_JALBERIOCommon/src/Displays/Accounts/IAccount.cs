using System;

namespace JALBERIO.Common.Displays.Accounts
{
    /// <summary>
    /// Represents an account
    /// </summary>
    public interface IAccount : ICloneable
    {
        /// <summary>
        /// The account name (the user custom description of account).
        /// </summary>
        string Name
        {
            get; set;
        }

        /// <summary>
        /// The account user name. 
        /// </summary>
        string UserName
        {
            get; set;
        }

        /// <summary>
        /// The account password.
        /// </summary>
        string Password
        {
            get; set;
        }

        /// <summary>
        /// The account level.
        /// </summary>
        ILevel Level
        {
            get; set;
        }
    } // End of public interface IAccount...

} // End of namespace JALBERIO.Common.Displays.Accounts..
