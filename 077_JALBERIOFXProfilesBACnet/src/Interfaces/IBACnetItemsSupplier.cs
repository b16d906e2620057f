/*
 * Gives string-keyed access to BACnet items and events, and looks up an item's object info by its
 * item key.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using System.Collections.Generic;

	public interface IBACnetItemsSupplier
	{
    #region Properties

    Dictionary<string, IFXBACnetItem> FXBACnetItems
    {
      get;
    }

    Dictionary<string, IFXBACnetItem> FXBACnetEvents
    {
      get;
    }


    #endregion

    #region Methods

    IFXObjectInfo GetFXObjectInfo(string itemKey);

    #endregion
	}
}
