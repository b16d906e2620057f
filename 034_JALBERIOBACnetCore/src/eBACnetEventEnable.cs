/*
 * In these event enable combinations, ToOffNormal_ToNormal is 10, the sum of ToNormal (2) and
 * ToOffNormal (8).
 */
namespace JALBERIO.BACnet.Core
{
	public enum eBACnetEventEnable
	{
		Disabled = 0,
		ToNormal = 2,
		ToOffNormal = 8,
		ToOffNormal_ToNormal = 10,
	}
}
