/*
 * A physical LED used in a display application, with its set of LED conditions; the whole
 * condition set can be replaced.
 */
using System;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Leds
{
    public interface  IApplicationLed : ICloneable
    {
        string Name
        {
            get;
        }

        ILed Led
        {
            get;
        }

        ObservableSet<ILedCondition> LedConditions
        {
            get;
            set;
        }
    }
}
