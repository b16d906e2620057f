/*
 * Exposes a list of states and a method that changes one state's value, given as text.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
	using System.Collections.Generic;

	using JALBERIO.Common.Types;

	public interface IFXBACnetStatesProperty
	{
    #region Properties

    void ChangeStateValue(IState state, string value);
		
		List<IState> States
    {
      get;
    }
    
    #endregion
	}
}
