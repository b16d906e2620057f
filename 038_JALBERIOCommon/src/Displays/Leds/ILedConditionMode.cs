/*
 * One pairing of a state with a blinking mode inside an LED condition; both parts can be replaced.
 */
using System;

using JALBERIO.Common.Types;

namespace JALBERIO.Common.Displays.Leds
{
    public interface ILedConditionMode : ICloneable
    {
        IState State
        {
            get;
            set;
        }

        IBlinkingMode BlinkingMode
        {
            get;
            set;
        }
    }
}
