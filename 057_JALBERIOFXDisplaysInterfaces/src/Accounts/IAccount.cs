using System;

namespace JALBERIO.FX.Displays.Interfaces.Accounts
{
    /// <summary>
    /// An account represents a user that can log into the display.\n
    /// An account has access to a set of folders.
    /// </summary>
    public interface IAccount : ICloneable
    {
        /// <summary>
        /// Name is the label in the application; UserName is what is typed to log in.
        /// </summary>
        string Name { get; set; }

        string UserName { get; set; }

        /// <summary>
        /// Gets the password.
        /// </summary>
        /// <value>The password.</value>
        string Password { get; set; }

        /// <summary>
        /// Level decides which password-protected items this account can reach.
        /// </summary>
        ILevel Level { get; set; }
    }
}
