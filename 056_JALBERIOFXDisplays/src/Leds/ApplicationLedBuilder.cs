/*
 * Turns an application source into an LED condition for the display this builder was created with.
 * Each status the source offers becomes one condition mode, and all of those modes share a single
 * blinking mode chosen by whether the source is a page. The builder also wraps hardware LEDs as
 * application LEDs.
 */
using System;
using JALBERIO.Common;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Leds
{
    [Serializable]
    public class ApplicationLedBuilder : IApplicationLedBuilder, IBuilder
    {
        private IDisplay _display;

        /// <summary>
        /// The display's LedsInfo must be the concrete LedsInfo class, because CreateLedCondition
        /// casts to it to look up blinking modes.
        /// </summary>
        internal ApplicationLedBuilder(IDisplay display)
        {
            _display = display;
        }

        public ILedCondition CreateLedCondition(IApplicationSource source)
        {
            ILedCondition ret = null;
            //Get all available ledmodes.
            ObservableSet<IBlinkingMode> modes = _display.LedsInfo.SupportedBlinkingModes;
            //Get all source statuses.
            IPage page = source as IPage;
            IBlinkingMode blink = null;
            // Sources that are not pages, such as data sources, get the steady On mode, while
            // pages get Fast.
            if (page == null)
            {//DatasourceLed
                blink = ((LedsInfo)_display.LedsInfo).GetBlinkingMode(BlinkingModeEnum.On);
            }
            else
            {//PageLed
                blink = ((LedsInfo)_display.LedsInfo).GetBlinkingMode(BlinkingModeEnum.Fast);
            }

            ObservableSet<ILedConditionMode> modesConditions = new ObservableSet<ILedConditionMode>();
            // A source with three statuses yields three condition modes, and all three use the
            // same blink mode.
            foreach (IState status in source.AvailableStatuses)
            {
                ILedConditionMode ledMode = CreateLedConditionMode(status, blink);
                modesConditions.Add(ledMode);
            }
            ret = new LedCondition(source, modesConditions);
            return ret;
        }

        public ILedConditionMode CreateLedConditionMode(IState status, IBlinkingMode mode)
        {
            ILedConditionMode ret = new LedConditionMode(status, mode);
            return ret;
        }

        /// <summary>
        /// Wraps one hardware LED. Nothing is looked up or validated here.
        /// </summary>
        internal IApplicationLed CreateLed(ILed l)
        {
            IApplicationLed ret = new ApplicationLed(l);
            return ret;
        }
    }
}
