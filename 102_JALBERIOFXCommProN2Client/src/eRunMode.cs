/*
 * Run states stored as a byte: IDLE 0, BUSY 1, INIT 2, WORKING 3.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eRunMode : byte
    {
        IDLE = 0,
        BUSY,
        INIT,
        WORKING,
    }
}
