using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for OffForcing.
	/// </summary>
  [Serializable()]
	public class OffForcing : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
