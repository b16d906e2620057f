/*
 * Ties an LED to an IApplicationSource. BlinkingModes pairs states of that source with the
 * blinking mode to use for each, and both the source and the set can be replaced.
 */
using System;

using JALBERIO.Common.Displays;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Leds
{
    public interface ILedCondition : ICloneable
    {
        string Name
        {
            get;
        }

        IApplicationSource Source
        {
            get;
            set;
        }

        ObservableSet<ILedConditionMode> BlinkingModes
        {
            get;
            set;
        }
    }
}
