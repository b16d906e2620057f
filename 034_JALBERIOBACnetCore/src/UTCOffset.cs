using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the offset is kept as a string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// UTC Offset
  /// </summary>
  public class UTCOffset
    : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
