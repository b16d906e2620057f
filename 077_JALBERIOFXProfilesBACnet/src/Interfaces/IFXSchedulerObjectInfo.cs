/*
 * Scheduler object info. It exposes the alternate-event key, whether an exception-day input is
 * connected to a calendar, and the scheduler kind derived from the object id.
 */
namespace JALBERIO.FX.Profiles.BACnet.Interfaces
{
#region Using Statments
	using System;
	using Values;
	using JALBERIO.BACnet.Core;
#endregion

	public interface IFXSchedulerObjectInfo : IFXObjectInfo
  {
    #region Properties
    string RefAlternateEventKey
    {
      get;
    }

    bool IsRefExceptionDayConnected
    {
      get;
    }

    eBACnetSchedulerType Type
    {
      get;
    }    

    #endregion

	}
}
