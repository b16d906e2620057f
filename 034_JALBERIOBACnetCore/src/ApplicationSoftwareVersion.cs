using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the version is kept as a string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Application Software Rev
  /// </summary>
  public class ApplicationSoftwareVersion
    : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.  

  //# Codegen: End of user modifiable section.
  }
}
