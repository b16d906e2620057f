using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for Polarity.
	/// </summary>
	[Serializable()]
	public class Polarity : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
