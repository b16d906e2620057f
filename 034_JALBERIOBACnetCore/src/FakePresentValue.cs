using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for FakePresentValue.
	/// </summary>
  [Serializable()]
	public class FakePresentValue : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
