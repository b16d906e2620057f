using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the supported object types are kept as one string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Protocol Object Types Supported
  /// </summary>
  public class ProtocolObjectTypesSupported
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
