using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for PriorityForWriting.
	/// </summary>
  [Serializable()]
	public class PriorityForWriting : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
	}
}
