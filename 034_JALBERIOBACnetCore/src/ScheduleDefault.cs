using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for ScheduleDefault.
	/// </summary>
  [Serializable()]
	public class ScheduleDefault : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
