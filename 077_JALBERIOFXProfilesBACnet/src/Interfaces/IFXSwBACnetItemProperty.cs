/*
 * An item property with a settable Commandable flag.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	public interface IFXSwBACnetItemProperty : IFXBACnetItemProperty
	{
    #region Properties

    bool Commandable
    {
      get;
			set;
    }
    #endregion
	}
}
