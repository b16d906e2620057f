using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Generic placeholder type; each use is told apart only by its identifier.
	/// </summary>
	[Serializable()]
	public class Spare : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.


        //# Codegen: End of user modifiable section.
	}
}
