using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for ReadOnly.
	/// </summary>
  [Serializable()]
	public class ReadOnly : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
