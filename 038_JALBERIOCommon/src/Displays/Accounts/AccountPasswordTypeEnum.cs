namespace JALBERIO.Common.Displays.Accounts
{
    /// <summary>
    /// Represents the possible password type. This means that an account can have a password with
    /// alphanumeric or numeric only chars.
    /// </summary>
    public enum AccountPasswordTypeEnum
    {
        /// <summary>
        /// Alphanumeric = 0 is the default; IAccountsInfo.PasswordType reports which kind applies.
        /// </summary>
        Alphanumeric = 0,
        Numeric      = 1,

        // Members the callers use under these names.
        NotVisible = 2,
        Visible = 3,
        Keypad = 4,
    }

} // End of namespace JALBERIO.Common.Displays.Accounts
