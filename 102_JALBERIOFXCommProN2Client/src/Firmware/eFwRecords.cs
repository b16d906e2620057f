/*
 * Fixed record numbers near the top of the 16-bit range, from 0xFFF7 to 0xFFFE.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{    
    public enum eFwRecords
    {        
        kRECNUM_BOARD_ID            = 0xFFFE,        
        kRECNUM_READ_CONFIG_ALLOWED = 0xFFF7,        
        kRECNUM_DEVICE_MODEL        = 0xFFFC
    }
}
