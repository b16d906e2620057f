/*
 * Adds an integer TimeDelay to a states property; no unit is declared.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	public interface IFXBACnetEventParamsProperty : IFXBACnetStatesProperty
	{
    #region Properties

    int TimeDelay
    {
      get;
    }

    #endregion
	}
}
