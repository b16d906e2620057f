using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for Archive.
	/// </summary>
  [Serializable()]
	public class Archive : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
