/*
 * Two trend modes, each carrying an Enum attribute with a spaced text form of its name.
 */
using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Trends
{
	public enum TrendModes
	{
		[Enum("Periodic sample")]
		Periodic_Sample,
		[Enum("On change")]
		On_Change,
	}
}
