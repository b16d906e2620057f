using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// DateList
  /// </summary>
  [Serializable()]
	public class DateList : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
