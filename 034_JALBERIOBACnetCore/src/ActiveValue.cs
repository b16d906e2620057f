using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for ActiveValue.
	/// </summary>
	[Serializable()]
	public class ActiveValue : BACnetProperty
	{
        //# Codegen 1.00: Below is user modifiable section.

        //# Codegen: End of user modifiable section.
		}
}
