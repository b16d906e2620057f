using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for InactiveText.
	/// </summary>
	[Serializable()]
	public class InactiveText : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
	}
}
