using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for AckRequired.
	/// </summary>
  [Serializable()]
	public class AckRequired : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
