using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for RecordCount.
	/// </summary>
  [Serializable()]
	public class RecordCount : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
