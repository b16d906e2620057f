using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass, used by both BinaryInput and BinaryOutput.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// FXFlags
  /// </summary>
  public class Flags
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
