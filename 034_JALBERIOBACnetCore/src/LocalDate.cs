using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the date is kept as a string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Local Date
  /// </summary>
  public class LocalDate
    : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
