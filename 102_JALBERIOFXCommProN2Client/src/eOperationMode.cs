/*
 * Operation mode codes with fixed, non-contiguous values, such as 16 and 17 for pass-through off
 * and on, and 32 to 35 for device links.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eOperationMode
    {
        Idle = 0,
        Normal = 1,
        Initialize = 5,
        StartTestMode = 4,
        PassThroughMode_OFF = 16,
        PassThroughMode_ON = 17,
        PassThroughScanLocalNetwork = 18,
        DetachDevice = 32,
        AttachDevice = 33,
        DisconnectDevice = 34,
        ConnectDevice = 35
    }
}
