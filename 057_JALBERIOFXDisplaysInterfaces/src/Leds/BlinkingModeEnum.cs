/*
 * LED blinking modes, numbered from 1: Off is 1, On is 4.
 */
namespace JALBERIO.FX.Displays.Interfaces.Leds
{
    public enum BlinkingModeEnum
    {
        Off = 1,
        Slow,
        Fast,
        On
    }
}
