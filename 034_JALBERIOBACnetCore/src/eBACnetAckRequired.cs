using System;

//# Codegen 1.00: Below is user modifiable section.
namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// The attribute sits inside the generated region, while the enum itself is outside it.
	/// </summary>
	[Serializable()]
	//# Codegen: End of user modifiable section. 
	public enum eBACnetAckRequired
	{
		/// <summary>
		/// Required uses the top bit of a byte, 0x80, and not 1, so a value test must compare
		/// against 0x80.
		/// </summary>
		NotRequired = 0x00,
        Required	= 0x80,
	}
}
