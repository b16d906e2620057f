namespace JALBERIO.Network.LON.LoomWrapper
{
	/// <summary>
	/// Encapsulate the capability of getting and settign values
	/// </summary>
	public interface ILoomFieldItem:IFieldItem
	{
		/// <summary>
		/// The value provider is passed in per call, so one item can be read or written through
		/// different providers.
		/// </summary>
		JALBERIO.Network.IJCIValue GetFieldValue(JALBERIO.Network.IValueProvider dataProvider);
		void SetFieldValue(JALBERIO.Network.IJCIValue value, JALBERIO.Network.IValueProvider dataProvider);
	}
}
