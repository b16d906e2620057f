using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for ExceptionSchedule.
	/// </summary>
  [Serializable()]
	public class ExceptionSchedule : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
	}
}
