using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// The class is named ApplicationID but its summary reads Project Revision.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Project Revision
  /// </summary>
  public class ApplicationID
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
