using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for CalendarType.
	/// </summary>
  [Serializable()]
	public class CalendarType : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
