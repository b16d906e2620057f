using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for EventFlags.
	/// </summary>
  [Serializable()]
	public class EventFlags : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
