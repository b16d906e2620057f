using System.Collections.Generic;

namespace JALBERIO.Network.LON
{
    /// <summary>
	/// Interface that represents a Lon Configuration Properties collection.
	/// </summary>
	public interface ILonCPs : System.Collections.IEnumerable
	{
		/// <summary>
		/// Interface that provides count of elements in the collection.
		/// </summary>
		int Count
		{
			get;
		}

		/// <summary>
		/// Interface that provides access to the Configuration Properties contained in the collection.
		/// </summary>
		ILonCP this[int index]
		{
			get;
		}
	}
}
