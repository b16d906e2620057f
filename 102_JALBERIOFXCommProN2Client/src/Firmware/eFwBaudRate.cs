/*
 * Codes 1 to 4 for four baud rates; the default 0 names none.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{    
    public enum eFwBaudRate
    {        
        e4800 = 1,
        e9600 = 2,
        e19200 = 3,
        e38400 = 4
    }   
}
