/*
 * A property that refers to another BACnet object, holding that object and a related object type,
 * both settable.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using JALBERIO.BACnet.Core;

	public interface IFXBACnetObjectProperty
  {
    #region Properties

    eBACnetObjectTypes RelatedObjType
    {
      get;
			set;
    }

    IFXBACnetObject BACnetObject
    {
      get;
			set;
    }
    #endregion
	}
}
