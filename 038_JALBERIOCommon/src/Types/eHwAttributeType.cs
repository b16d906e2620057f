namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Hardware enum kinds; the trailing comments give the related table names.
    /// </summary>
    public enum eHwEnumType                 
	{
		 /// <summary>
		 /// Implicit values from 0; reordering changes the numbers.
		 /// </summary>
		 eAIChannel,                                // AIChannelType
		 eAISetup,                                  // AISetup
		 eAIFanSetup,                               // AISetup2
		 eDIChannel,                                // DIChannelType 
		 eAOChannel,                                // AOChannelType
		 eAOSetup,                                  // AOSetup
		 eDOChannel,                                // DOChannelType
         /// <summary>
         /// Adding a member after this one keeps the existing values.
         /// </summary>
         eRefrigerant,                              //Refrigerant(Scroll Chiller)
	}
}
