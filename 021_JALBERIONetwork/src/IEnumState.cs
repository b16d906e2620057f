namespace JALBERIO.Network
{
	/// <summary>
	/// This interface represents an EnumState.
	/// </summary>
	public interface IEnumState
	{
		string Name
		{
			get;
		}
		int Value
		{
			get;
		}
	}
}
