/*
 * Adds daylight-saving and UTC-difference keys, both passed in by the caller in FXDTObjectInfo.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
#region Using Statments
  using Values;
  using JALBERIO.Common.Objects;
#endregion

	public interface IFXDTObjectInfo : IFXObjectInfo
	{
    string RefDaylightSavingKey { get; }

		string RefUTCDifferenceKey { get; }
	}
}
