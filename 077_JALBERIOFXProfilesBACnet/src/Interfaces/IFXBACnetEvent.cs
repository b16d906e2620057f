/*
 * An item that is also an event, with an integer id, an acknowledgement flag, its list of event
 * states and a related item.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
#region Using Statments

	using System.Collections.Generic;

	using JALBERIO.Common.Types;
  
#endregion

	public interface IFXBACnetEvent : IFXBACnetItem
	{
    #region Properties

    int Id
    {
      get;
    }
    
		bool AckRequired
    {
      get;
    }

    List<IState> EventStates
    {
      get;
    }
    
		IFXBACnetItem RelatedItem
    {
      get;
    }

    #endregion
	}
}
