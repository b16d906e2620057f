using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for HolidayCalendar.
	/// </summary>
  [Serializable()]
	public class HolidayCalendar : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
	}
}
