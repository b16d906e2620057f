using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the supported services are kept as one string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Protocol Services Supported
  /// </summary>
  public class ProtocolServicesSupported
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
