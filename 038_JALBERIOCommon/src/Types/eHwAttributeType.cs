/*
 * Lists the kinds of hardware enumeration table that ITypeBuilder.BuildHwAttribute receives along
 * with an XML node and a device name. The first eight members are implicit and run 0 to 7, from
 * eAIChannel to eRefrigerant. The explicit members continue without a gap from AnalogIn = 8 to
 * DI_LED_COLORS = 27.
 */
namespace JALBERIO.Common.Types
{
    public enum eHwEnumType                 
	{
		 eAIChannel,                                // AIChannelType
		 eAISetup,                                  // AISetup
		 eAIFanSetup,                               // AISetup2
		 eDIChannel,                                // DIChannelType 
		 eAOChannel,                                // AOChannelType
		 eAOSetup,                                  // AOSetup
		 eDOChannel,                                // DOChannelType
         eRefrigerant,                              //Refrigerant(Scroll Chiller)

         // Members the callers use under these names.
         AnalogIn = 8,
         PackageType = 9,
         AnalogEnableHwLogic = 10,
         DigitalEnableHwLogic = 11,
         EEPromSize = 12,
         AnalogOutHardware = 13,
         DigitalIn = 14,
         DigitalIO = 15,
         DigitalOut = 16,
         DigitalOutHardware = 17,
         Relay = 18,
         TEXT = 19,
         MINUTES = 20,
         ENUM_INTEGER = 21,
         IMMEDIATE_ENUM = 22,
         COIL_TYPE = 23,
         CONTACT_TYPE = 24,
         IGNORE_ENUM = 25,
         APPLICATION_MODE = 26,
         DI_LED_COLORS = 27,
	}
}
