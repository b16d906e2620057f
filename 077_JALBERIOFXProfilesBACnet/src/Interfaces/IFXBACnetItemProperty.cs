/*
 * An associable property that holds one item, which callers may read or replace.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using JALBERIO.Common.Objects;
	public interface IFXBACnetItemProperty : IFXBACnetAssociableProperty
  {
    #region Properties

    IFXBACnetItem Item
    {
      get;
			set;
    }
    #endregion
	}
}
