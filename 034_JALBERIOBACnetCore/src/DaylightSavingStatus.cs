using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; all data lives in BACnetProperty.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Daylight Savings Status
  /// </summary>
  public class DaylightSavingStatus
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
