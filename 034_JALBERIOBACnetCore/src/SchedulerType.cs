using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for SchedulerType.
	/// </summary>
  [Serializable()]
	public class SchedulerType : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
