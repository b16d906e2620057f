/*
 * A single ApplicationOverride flag; implementers must support setting it.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	public interface IFXBACnetDeviceProperty
	{
    #region Properties

    bool ApplicationOverride { get; set; }

    #endregion
	}
}
