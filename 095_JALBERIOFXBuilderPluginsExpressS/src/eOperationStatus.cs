/*
 * Outcome of an operation: completed, canceled by the user, or unknown error.
 */
namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public enum eOperationStatus
    {
        Completed,
        CanceledByUser,
        UnknowError
    }
}
