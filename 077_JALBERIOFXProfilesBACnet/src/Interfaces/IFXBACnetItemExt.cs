/*
 * Adds the related object info to a network item; IFXBACnetItem is already inherited through
 * IFXBACnetNetworkItem.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using JALBERIO.Common.Types;
	using JALBERIO.Common.Objects;
	using JALBERIO.Common.Items;
	
  public interface IFXBACnetItemExt : IFXBACnetNetworkItem, IFXBACnetItem
  {
    #region Properties
    IFXObjectInfo ObjectInfo
    {
      get;
    }
    #endregion
  }
}
