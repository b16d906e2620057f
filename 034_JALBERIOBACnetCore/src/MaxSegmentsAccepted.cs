using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the count is kept as a string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Max Segments Accepted
  /// </summary>
  public class MaxSegmentsAccepted
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
