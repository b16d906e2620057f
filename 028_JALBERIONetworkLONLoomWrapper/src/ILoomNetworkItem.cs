using JALBERIO.Network;

namespace JALBERIO.Network.LON.LoomWrapper
{
	/// <summary>
	/// Encapsulates all the properties that are needed by our code
	/// </summary>
	public interface ILoomNetworkItem:INetworkItem
	{
		/// <summary>
		/// Uniquely identifies the item in a device
		/// </summary>
		int uniqueID {get;}
		/// <summary>
		/// Identifies the class of the item
		/// </summary>
		int classID { get;}
	}
}
