using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Marker subclass, shared by Calendar and Schedule objects.
	/// </summary>
	[Serializable()]
	public class PresentValue : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
