using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; all data lives in BACnetProperty.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Database Revision
  /// </summary>
  public class DatabaseRevision
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
