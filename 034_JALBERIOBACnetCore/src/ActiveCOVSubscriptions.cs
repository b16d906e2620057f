using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// Marker subclass; the subscriptions are kept as one string Value.
  /// </summary>
  [Serializable()]
  /// <summary>
  /// Active Subscriptions
  /// </summary>
  public class ActiveCOVSubscriptions
    : BACnetProperty
  {
    //# Codegen 1.00:Below is user modifiable section.  

    //# Codegen: End of user modifiable section.
  }
}
