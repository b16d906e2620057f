using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Types
{
	/// <summary>
	/// Kind of value a property holds, used to pick how it is entered.
	/// </summary>
	public enum PropertyTypes
	{
		AlfaNumeric,
		Numeric,
		Address,

		// Members the callers use under these names.
		PEOPLE = 3,
		BINDABLE = 4,
		Propriatary = 5,
		ConcertStatus = 6,
		Enumerations = 7,
	}
}
