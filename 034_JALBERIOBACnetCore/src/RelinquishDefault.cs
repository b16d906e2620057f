using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for RelinquishDefault.
	/// </summary>
	[Serializable()]
	public class RelinquishDefault : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
