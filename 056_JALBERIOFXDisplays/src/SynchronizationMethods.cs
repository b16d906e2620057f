/*
 * Actions a reference check picks for a stale link: none, remove, or renew.
 */
namespace JALBERIO.FX.Displays
{
    enum SynchronizationMethods
    {
        None,
        Remove,
        RenewAndMantain,
        Renew
    }
}
