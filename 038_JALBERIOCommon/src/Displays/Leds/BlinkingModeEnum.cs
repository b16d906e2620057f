/*
 * LED modes numbered from 1 (Off) to 4 (On), so zero matches no member.
 */
namespace JALBERIO.Common.Displays.Leds
{
    public enum BlinkingModeEnum
    { 
        Off   = 0x01,
        Slow  = 0x02,
        Fast  = 0x03,
        On    = 0x04,
    }
}
