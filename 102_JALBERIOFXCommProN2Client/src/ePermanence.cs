/*
 * Permanence states, with Permanent as 0 and therefore the default.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum ePermanence
    {
        Permanent = 0,
        Volatile = 1,
        Unknown = 2,
    }
}
