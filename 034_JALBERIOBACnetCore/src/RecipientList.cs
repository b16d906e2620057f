using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for RecipientList.
	/// </summary>
  [Serializable()]
	public class RecipientList : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
