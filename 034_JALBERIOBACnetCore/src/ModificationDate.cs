using System;

namespace JALBERIO.BACnet.Core
{
  /// <summary>
  /// ModificationDate
  /// </summary>
  [Serializable()]
	public class ModificationDate : BACnetProperty
  {
  //# Codegen 1.00: Below is user modifiable section.

  //# Codegen: End of user modifiable section.
	}
}
