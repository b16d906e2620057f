using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for AckedTransition.
	/// </summary>
  [Serializable()]
	public class AckedTransition : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
