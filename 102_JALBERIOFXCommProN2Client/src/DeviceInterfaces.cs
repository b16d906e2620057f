namespace JALBERIO.FXCommProN2.Client
{
	/// <summary>
	/// FX controller on the sub-net of a master device.
	/// </summary>
	public interface IFxSlaveDevice : IFxDevice, IPassThroughDevice
	{
	}

	/// <summary>
	/// FX controller behind an FX router (gateway) device.
	/// </summary>
	public interface IFxGatewayDevice : IFxDevice, IPassThroughDevice
	{
	}

	/// <summary>
	/// Third-party N2 device behind a gateway.
	/// </summary>
	public interface I3rdPartyGatewayDevice : IN2Device, IPassThroughDevice
	{
	}

	/// <summary>
	/// System 9100 device behind a System 9100 gateway.
	/// </summary>
	public interface ISystem91GatewayDevice : IN2Device
	{
		string MasterDeviceN2Address { get; }
	}

	/// <summary>
	/// Device behind a gateway whose sub-net is not N2.
	/// </summary>
	public interface INotN2GatewayDevice : IN2Device
	{
		string MasterDeviceN2Address { get; }
	}
}
