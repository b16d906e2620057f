using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// EventType
  /// </summary>
  [Serializable()]
	public class EventType : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
