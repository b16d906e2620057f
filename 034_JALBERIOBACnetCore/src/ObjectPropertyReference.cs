using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for ObjectPropertyReference.
	/// </summary>
  [Serializable()]
	public class ObjectPropertyReference : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
  }
}
