using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for COVIncrement.
	/// </summary>
	[Serializable()]
	public class COVIncrement : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
       	//# Codegen: End of user modifiable section.
	}
}
