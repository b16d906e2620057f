using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for NotificationClass.
	/// </summary>
	[Serializable()]
	public class NotificationClassProperty : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.

        //# Codegen: End of user modifiable section.
	}
}
