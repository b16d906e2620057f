using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the identifier is kept as a string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Manufacturer Id
  /// </summary>
  public class VendorIdentifier
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
