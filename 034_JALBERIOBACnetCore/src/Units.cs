using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Marker subclass; all data lives in BACnetProperty.
	/// </summary>
	[Serializable()]
	public class Units : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
		}
}
