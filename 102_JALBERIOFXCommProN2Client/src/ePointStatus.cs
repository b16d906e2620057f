/*
 * Point status: reliable (0, the default), unreliable, or override active.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum ePointStatus
    {
        Reliable = 0,
        Unreliable = 1,
        OverrideActive = 2
    }
}
