using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for ActiveText.
	/// </summary>
	[Serializable()]
	public class ActiveText : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.
        //# Codegen: End of user modifiable section.
		}
}
