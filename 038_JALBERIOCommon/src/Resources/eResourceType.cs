/*
 * Lists the kinds of hardware resource. Unknown is 0, and the values 1, 10 and 11 are unassigned.
 */
namespace JALBERIO.Common.Resources
{
    public enum eResourceType
    {
        Unknown,
        Modem = 2,
        RS232 = 3,
        Printer = 4,
        Fax = 5,
        Bluetooth = 6,
        ZigBee = 7,
        WiFi = 8,

        // Members the callers use under these names.
        RESERVED = 9,
        eRT_RS485_1 = 12,
        eRT_RS485_0 = 13,
        Modem_Cell = 14,
    }
}
