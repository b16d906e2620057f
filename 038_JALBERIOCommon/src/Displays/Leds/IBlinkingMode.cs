/*
 * A blinking mode identified by BlinkingModeEnum, with a description.
 */
namespace JALBERIO.Common.Displays.Leds
{
    public interface IBlinkingMode
    {
        BlinkingModeEnum Id
        {
            get;
        }

        string Description
        {
            get;
        }
    }
}
