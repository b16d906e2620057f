using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
	/// Interface for contact property and parameter bindigs.
	/// </summary>
    public interface IStringSource
    {
		/// <summary>
		/// String resources associated with the contact or parameter.
		/// </summary>
		string Name { get; }
		/// <summary>
		/// String resources key.
		/// </summary>
		string Key { get; }
		/// <summary>
		/// Source type (contact, contact property or parameter).
		/// </summary>
    	PropertyTypes SourceType { get; }
		/// <summary>
		/// Expected data length. -required for estimation-
		/// </summary>
		int Length { get; }
    }
}
