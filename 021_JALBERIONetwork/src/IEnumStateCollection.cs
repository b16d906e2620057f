/*
 * A read-only collection of enum states that can be indexed, counted and enumerated.
 */
namespace JALBERIO.Network
{
	public interface IEnumStateCollection : System.Collections.IEnumerable
	{
		int Count
		{
			get;
		}

		IEnumState this[int index]
		{
			get;
		} 
	}
}
