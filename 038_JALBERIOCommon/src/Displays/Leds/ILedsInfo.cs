/*
 * LED limits of a display model: the maximum number of conditions, and the sets of supported LEDs
 * and blinking modes; IDisplay exposes it as LedsInfo.
 */
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Collections;

namespace JALBERIO.Common.Displays.Leds
{
    public interface ILedsInfo
    {
        int MaxConditions
        {
            get;
        }

        ObservableSet<ILed> SupportedLeds
        {
            get;
        }

        ObservableSet<IBlinkingMode> SupportedBlinkingModes
        {
            get;
        }
    }
}
