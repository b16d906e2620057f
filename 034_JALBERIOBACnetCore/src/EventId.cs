using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for EventId.
	/// </summary>
  [Serializable()]
	public class EventId : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
