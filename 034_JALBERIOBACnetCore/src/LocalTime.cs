using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the time is kept as a string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Local Time
  /// </summary>
  public class LocalTime
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
