using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for FileIdFlags.
	/// </summary>
  [Serializable()]
	public class FileIdFlags : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
