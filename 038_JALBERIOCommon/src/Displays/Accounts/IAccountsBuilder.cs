/*
 * A builder, obtained through IBuildersPool.GetBuilder, that creates new IAccount instances.
 */
namespace JALBERIO.Common.Displays.Accounts
{
    public interface IAccountsBuilder : IBuilder
    {
        IAccount CreateAccount();
    }
}
