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
	}
}
