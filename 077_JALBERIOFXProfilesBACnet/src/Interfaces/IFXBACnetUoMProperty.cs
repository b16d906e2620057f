/*
 * A property carrying a settable BACnet unit of measure.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using JALBERIO.Common.UoM;
	public interface IFXBACnetUoMProperty
  {
    #region Properties

    IBACnetUnit BACnetUnit
    {
      get;
			set;
    }

    #endregion
	}
}
