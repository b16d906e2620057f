using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for FileType.
	/// </summary>
  [Serializable()]
	public class FileType : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
