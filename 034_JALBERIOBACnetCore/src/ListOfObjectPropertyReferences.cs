using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for ListOfObjectPropertyReferences.
	/// </summary>
  [Serializable()]
	public class ListOfObjectPropertyReferences : BACnetProperty
  {
  //# Codegen 1.00 : Below is user modifiable section.

  //# Codegen: End of user modifiable section.
	}
}
