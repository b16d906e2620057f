namespace JALBERIO.UI
{
	/// <summary>
	/// Gives the memory dump form the bytes of a device's memory.
	/// </summary>
	public interface IMemoryDumper
	{
		byte[] readMemory(uint address, int length);
	}
}
