using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for EventEnable.
	/// </summary>
  [Serializable()]
	public class EventEnable : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
