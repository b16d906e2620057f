using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Marker subclass; its array content is kept as one string.
	/// </summary>
	[Serializable()]
	public class PriorityArray : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
