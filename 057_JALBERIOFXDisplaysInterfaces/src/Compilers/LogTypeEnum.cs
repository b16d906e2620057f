/*
 * Formats a compiler log can be returned in through GetLog.
 */
namespace JALBERIO.FX.Displays.Interfaces.Compilers
{
    public enum LogTypeEnum
    {
        Text,
        XML
    }
}
