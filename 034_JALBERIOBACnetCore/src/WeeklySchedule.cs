using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for WeeklySchedule.
	/// </summary>
  [Serializable()]
	public class WeeklySchedule : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
	}
}
