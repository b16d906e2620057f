using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for OnForcing.
	/// </summary>
  [Serializable()]
	public class OnForcing : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
