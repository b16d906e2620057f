using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the timeout is kept as a string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Apdu Timeout
  /// </summary>
  public class APDUTimeout
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
