using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for EventState.
	/// </summary>
	[Serializable()]
	public class EventState : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
