using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for EventTimestamps.
	/// </summary>
  [Serializable()]
	public class EventTimeStamps : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
