using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// The summary sits after the attribute, so documentation tools may not attach it.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Device Status
  /// </summary>
  public class SystemStatus
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
