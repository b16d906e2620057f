using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for FileSize.
	/// </summary>
  [Serializable()]
	public class FileSize : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
