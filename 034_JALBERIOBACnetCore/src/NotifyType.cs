using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// NotifyType
  /// </summary>
  [Serializable()]
	public class NotifyType : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
