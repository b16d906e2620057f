using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the bindings are kept as one string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Device Address Binding
  /// </summary>
  public class DeviceAddressBinding
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
