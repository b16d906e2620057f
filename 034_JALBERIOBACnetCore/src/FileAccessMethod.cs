using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for FileAccessMethod.
	/// </summary>
  [Serializable()]
	public class FileAccessMethod : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
