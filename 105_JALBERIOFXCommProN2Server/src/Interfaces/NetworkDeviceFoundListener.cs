namespace JALBERIO.FXCommProN2.Server.Interfaces
{
	/// <summary>
	/// Network listener called when a network device is found.
	/// </summary>
	public delegate void NetworkDeviceFoundListener(object sender, INetworkDevice device);
}
