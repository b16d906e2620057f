/*
 * Requested application states: stop, start or load.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eForceApplicationStatus
    {
        Stop,
        Start,
        Load,
    }
}
