/*
 * Extends object info for an AO object with a disable key, output limits held as strings, and a
 * numeric unit type.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
#region Using Statments
  using Values;
  using JALBERIO.Common.Objects;
  using JALBERIO.Common.Types;
#endregion

	public interface IFXAOObjectInfo: IFXObjectInfo
  {
    string RefDisableKey { get; }
    string MaxOutput { get; }
    string MinOutput { get; }
    INumericType UnitType { get; }	
	}
}
