/*
 * Holds a display's LED capabilities: the maximum number of conditions, the supported hardware
 * LEDs and the supported blinking modes. It also holds the element and attribute names for the XML
 * descriptor that describes those capabilities, and for the application descriptor that stores LED
 * conditions. ApplicationLedBuilder reads the blinking modes through GetBlinkingMode, and the int
 * overloads resolve numeric ids to the matching blinking mode or LED.
 */
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Utilities.Collections.Generics;
using System;

namespace JALBERIO.FX.Displays.Leds
{
    [Serializable]
	public class LedsInfo : ILedsInfo
	{
        #region Xml descriptor Fields
        /// <summary>
        /// Names used in the display's XML descriptor. The values containing a slash name an
        /// element inside its container element, for example BlinkingMode inside BlinkingModes.
        /// </summary>
        public const string LEDSINFO_NODE						= "LedsInfo";
		public const string A_LEDSINFO_MAX_CONDITIONS			= "MaxConditions";
		public const string BLINKINGMODE_NODE					= "BlinkingModes/BlinkingMode";
		public const string A_BLINKINGMODE_ID					= "ID";
		public const string A_BLINKINGMODE_FirmwareCode			= "FWCode";
		public const string A_BLINKINGMODE_DESCRIPTION			= "Description";
		public const string HWLEDS_NODE							= "HWLeds/HWLed";
		public const string A_HWLED_ID                          = "ID";
        public const string A_HWLED_ICON_ID                     = "IconID";
        public const string A_HWLED_NAME                        = "Name";
		public const string A_HWLED_FirmwareCode                = "FWCode";
        #endregion

        #region Application descriptor Fields
        /// <summary>
        /// Names for storing LED conditions in the application descriptor. A mode's BlinkingId and
        /// Value attributes hold the blinking mode id and the state id, the same pair a
        /// LedConditionMode is built from.
        /// </summary>
        public const string APD_LEDS = "Leds";
        public const string APD_LED = "Led";
        public const string APD_LED_ID = "LedId";

        public const string APD_LED_CONDITIONS = "Conditions";
        public const string APD_LED_CONDITION = "Condition";
        public const string APD_LED_CONDITION_SOURCE_ID = "SourceId";
        public const string APD_LED_CONDITION_VIRTUAL_SOURCE_TYPE = "Type";
        public const string APD_LED_CONDITION_SNVT = "SNVT";


        public const string APD_LED_CONDITION_MODES = "Modes";
        public const string APD_LED_CONDITION_MODE = "Mode";
        public const string APD_LED_CONDITION_MODE_BLINKING_ID= "BlinkingId";
        public const string APD_LED_CONDITION_MODE_STATE_ID = "Value";
        #endregion

        private int _maxConditions;
        private ObservableSet<IBlinkingMode> _supportedBlinkingModes;
        private ObservableSet<ILed> _supportedLeds;

        #region Attributes
        /// <summary>
        /// Used internally to build the info from parsed descriptor data.
        /// </summary>
        internal LedsInfo(int maxConditions, ObservableSet<ILed> leds, ObservableSet<IBlinkingMode> bModes)
		{
            _maxConditions = maxConditions;
            _supportedBlinkingModes = bModes;
            _supportedLeds = leds;
		}
        /// <summary>
        /// Nothing in this class checks a condition count against this limit.
        /// </summary>
        public int MaxConditions
        {
            get { return _maxConditions; }
            set { _maxConditions = value; }
        }
        public ObservableSet<ILed> SupportedLeds
        {
            get { return _supportedLeds; }
            set { _supportedLeds = value; }
        }
        public ObservableSet<IBlinkingMode> SupportedBlinkingModes
        {
            get { return _supportedBlinkingModes; }
            set { _supportedBlinkingModes = value; }
        }

        #endregion

        /// <summary>
        /// Searches the supported blinking modes for one whose Id equals the given id.
        /// ApplicationLedBuilder calls this with On and Fast.
        /// </summary>
        public IBlinkingMode GetBlinkingMode(BlinkingModeEnum id)
        {
            return _supportedBlinkingModes.Find(x => x.Id == id);
        }

        /// <summary>
        /// Casts without a range check, so a numeric id of 2 is compared as (BlinkingModeEnum)2 and
        /// matches only a mode whose Id carries that same value.
        /// </summary>
        internal IBlinkingMode GetBlinkingMode(int id)
        {
            return GetBlinkingMode((BlinkingModeEnum)id);
        }

        /// <summary>
        /// Looks up a supported hardware LED by its numeric Id.
        /// </summary>
        internal ILed GetLed(int id)
        {
            return _supportedLeds.Find(x => x.Id == id);
        }
    }
}
