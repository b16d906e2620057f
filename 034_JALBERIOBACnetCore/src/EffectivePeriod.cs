using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for EffectivePeriod.
	/// </summary>
  [Serializable()]
	public class EffectivePeriod : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
	}
}
