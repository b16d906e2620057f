using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Properties with no members of their own use the shared base storage.
	/// </summary>
	[Serializable()]
	public class ObjectIdentifier : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
