/*
 * Lists synchronization choices by fixed number, with None as the zero default.
 */
namespace JALBERIO.FX.Displays.Synchronization
{
    internal enum SynchronizationMethods
    {
        None            = 0,
        Remove          = 1,
        RenewAndMantain = 2,
        Renew           = 3,
    }
}
