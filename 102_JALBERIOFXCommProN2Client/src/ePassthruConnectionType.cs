/*
 * Pass-through connection kinds; NotConnected is 0 and thus the default.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum ePassthruConnectionType
    {
        NotConnected = 0,
        Distributed = 1,
        Gateway = 2,
        LPB = 3
    }
}
