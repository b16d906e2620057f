using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; all data lives in BACnetProperty.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Max Master
  /// </summary>
  public class MaxMasters
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
