using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for OutOfService.
	/// </summary>
	[Serializable()]
	public class OutOfService : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
