using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the length is kept as a string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Max Apdu Length Accepted
  /// </summary>
  public class MaxAPDULength
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
