/*
 * Command arguments from the LED explorer that carry either the application or a LED, depending on
 * which constructor was used. The property that was not set stays null, and the single-argument
 * constructor leaves both null. A handler can therefore tell which node was chosen by checking
 * which property is non-null. CommandType and CanExecute come from CommandEventArgs.
 */
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Leds;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Carries the application or the LED the user selected in the LED explorer.
    /// </summary>
    public class ApplicationLedEventArgs : CommandEventArgs
    {
        private IDisplayApplication mApplication;
        private IApplicationLed mLed;

        public ApplicationLedEventArgs(CommandType commandType)
            : base(commandType)
        {
        }

        public ApplicationLedEventArgs(CommandType commandType, IDisplayApplication application)
            : base(commandType)
        {
            mApplication = application;
        }

        public ApplicationLedEventArgs(CommandType commandType, IApplicationLed led)
            : base(commandType)
        {
            mLed = led;
        }

        public IDisplayApplication Application
        {
            get { return mApplication; }
        }

        public IApplicationLed Led
        {
            get { return mLed; }
        }
    }
}
