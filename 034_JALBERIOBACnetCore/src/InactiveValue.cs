using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for InactiveValue.
	/// </summary>
	[Serializable()]
	public class InactiveValue : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.

        //# Codegen: End of user modifiable section.
	}
}
