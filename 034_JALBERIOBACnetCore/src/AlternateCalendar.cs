using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for AlternateCalendar.
	/// </summary>
  [Serializable()]
	public class AlternateCalendar : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
	}
}
