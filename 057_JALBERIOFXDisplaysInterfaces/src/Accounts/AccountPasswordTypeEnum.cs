/*
 * Password kinds an account can use, read from IAccountsInfo.PasswordType.
 */
namespace JALBERIO.FX.Displays.Interfaces.Accounts
{
  public enum AccountPasswordTypeEnum
  {
    Alphanumeric,
    Numeric
  }
}
