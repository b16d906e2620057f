/*
 * Extends object info for an AI object with an unreliable key, reliability limits held as strings,
 * and a numeric unit type.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
#region Using Statments
	using Values;
	using JALBERIO.Common.Objects;
	using JALBERIO.Common.Types;
#endregion

	public interface IFXAIObjectInfo : IFXObjectInfo
	{
    string RefUnreliableKey { get; }

    string ReliabilityHighLimit { get; }

    string ReliabilityLowLimit { get; }

    INumericType UnitType { get; }	
	}
}
