using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Summary description for eCalendarType.
	/// </summary>
	[Serializable()]
	public enum eBACnetCalendarType
	{
		/// <summary>
		/// Numbering starts at 1, so a default 0 value of this enum matches no named member.
		/// </summary>
		Holiday = 1,
		Alternate = 2,
	}
}
