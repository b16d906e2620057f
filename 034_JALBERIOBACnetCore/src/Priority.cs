using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Priority
  /// </summary>
  [Serializable()]
	public class Priority : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
