using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// EventParameters
  /// </summary>
  [Serializable()]
	public class EventParameters : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.

	//# Codegen: End of user modifiable section.
  }
}
