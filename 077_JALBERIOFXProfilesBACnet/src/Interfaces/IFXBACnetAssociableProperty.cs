/*
 * Exposes three read-only flags: whether a link is mandatory, explicit, and associated.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	public interface IFXBACnetAssociableProperty
	{
    #region Properties
    bool IsMandatoryLink { get; }

    bool IsExplicitLink { get; }

    bool IsAssociated { get; }
    #endregion
	}
}
