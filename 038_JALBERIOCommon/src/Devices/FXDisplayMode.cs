/*
 * Two display modes, Local and Remote; Local is zero, so it is the default value.
 */
namespace JALBERIO.Common.Devices
{
	public enum FXDisplayMode
	{
		Local,
		Remote,
	}
}
