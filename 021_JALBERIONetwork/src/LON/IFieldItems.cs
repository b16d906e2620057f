using System.Collections.Generic;

namespace JALBERIO.Network.LON
{
    /// <summary>
	/// Base interface that represents a collection of field items.
	/// </summary>
	public interface IFieldItems : System.Collections.IEnumerable
	{
		/// <summary>
		/// Interface that provides count of elements in the collection.
		/// </summary>
		int Count
		{
			get;
		}

		/// <summary>
		/// Interface that provides access to the fields in the collection.
		/// </summary>
		IFieldItem this[int index]
		{
			get;
		}
    }
}
