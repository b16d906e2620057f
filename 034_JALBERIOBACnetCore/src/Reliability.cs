using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for Reliability.
	/// </summary>
	[Serializable()]
	public class Reliability : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
