using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the object list is kept as one string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Object List
  /// </summary>
  public class ObjectList
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
