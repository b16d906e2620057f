/*
 * Holds the shared enums for polling modes and protocol commands. In both, the first entries carry
 * hex values and the rest carry explicit decimal numbers, and every value is distinct.
 */
namespace JALBERIO.Common.Items
{
    public enum eMode 
    {
        NoPoll = 0x00,
        Cov = 0x01,
        Slow = 0x02,
        Fast = 0x03,
        Cos = 0x04,

        // Members the callers use under these names.
        Init = 5,
        Change = 6,
        ReadOnly = 7,
        WriteOnly = 8,
        ReadWrite = 9,
        ReadWriteOnly = 10,
        A = 11,
        M = 12,
        AM = 13,
        NS = 14,
        READ = 15,
    }

    public enum eProtocolCommand
    {
        Write = 0x00,
        Override = 0x01,
        Read = 0x02,
        /// <summary>
        /// Disable is 3 here but 2 in eWritingMode, so a plain numeric cast turns
        /// eWritingMode.Disable into Read.
        /// </summary>
        Disable = 0x03,

        // Members the callers use under these names.
        CUSTOM_READ = 4,
        AllWrite = 5,
        WriteDefault = 6,
        /// <summary>
        /// No member has the value 7, 8 or 10, so casting one of those numbers gives an unnamed
        /// value.
        /// </summary>
        Undefined = 9,
        AlarmMask = 11,
        WhiteCMD = 12,
        ActualValue = 13,
    }
}
