/*
 * Describes a scheduler object whose kind is derived from its object id, and fills its keys
 * according to that kind during construction. OnOff and WeeklyOccupancy schedulers resolve the key
 * linked to the alternate-event input and check whether their exception-day input is wired to a
 * calendar. WeeklyOccupancy also resolves its own output key from the current-state field instead
 * of taking the caller's. Calendar schedulers keep only the caller's output key. Every kind takes
 * the caller's input key.
 */
namespace JALBERIO.FX.Profiles.BACnet
{
#region Using Statments
  using System;
  using Values;
  using JALBERIO.Common.Objects;
  using JALBERIO.Common.Utilities;
  using JALBERIO.Common.Items;
  using JALBERIO.Common.Types;
  using JALBERIO.Common.UoM;
  using JALBERIO.BACnet.Core;



  using JALBERIO.Common.Network;
  using JALBERIO.Common.Application;
  using JALBERIO.FX.Profiles.BACnet.Interfaces;
  #endregion

	[Serializable]
	internal class FXSchedulersObjectInfo : FXObjectInfo, IFXSchedulerObjectInfo
	{
    #region Consts

		internal const int OUTPUT_OUT_INDX = 0;
    
    internal const int EXCEPTION_DATE_OUT_INDX = 0;

    internal const int EVENT_INP_INDX = 0;

    internal const int EXCEPTION_EVENT_INP_INDX = 0;

    private const int EXCEPTION_DAY_WEEK_INP_INDX = 2;

    private const int EXCEPTION_DAY_ONOFF_INP_INDX = 4;

    private const int ALTERNATE_EVENT_INP_INDX = 1;

    private const int CURRENT_STATE_FIELD_OUT_INDX = 0;
    #endregion

    #region Members

    private bool _exceptionDayConnected;

    private string _refAlternateEventKey = string.Empty;
    #endregion

    #region Constructor

		internal FXSchedulersObjectInfo(
      INativeObject obj,
			string refOutputKey,
			string refInputKey)
      : base(obj)
		{
      // Type reads ObjectId, which the base constructor has already set. Ids other than 1101, 1100
      // and 1103 throw from Type itself, so construction fails for them.
      eBACnetSchedulerType eSchedulerType = ((IFXSchedulerObjectInfo) this).Type;
		  switch (eSchedulerType)
		  {
          case eBACnetSchedulerType.OnOff:
              #region Event Scheduler
              _refOutputKey = refOutputKey;

              _refAlternateEventKey = ConnectionParser.GetConnectedNetworkItemKey(obj, ALTERNATE_EVENT_INP_INDX, eDirection.Input);

              // The exception-day input is at index 4 here but at index 2 for WeeklyOccupancy.
              _exceptionDayConnected = ConnectionParser.IsConnectedToCalendar(obj.Inputs[EXCEPTION_DAY_ONOFF_INP_INDX]);
              #endregion
              break;

          case eBACnetSchedulerType.WeeklyOccupancy:
              #region State Scheduler
              // The refOutputKey argument is ignored for this kind; the key comes from field 0 of
              // output 0.
              _refOutputKey = ConnectionParser.GetConnectedNetworkItemKey(obj, OUTPUT_OUT_INDX, CURRENT_STATE_FIELD_OUT_INDX, eDirection.Output);

              _refAlternateEventKey = ConnectionParser.GetConnectedNetworkItemKey(obj, ALTERNATE_EVENT_INP_INDX, eDirection.Input);

              _exceptionDayConnected = ConnectionParser.IsConnectedToCalendar(obj.Inputs[EXCEPTION_DAY_WEEK_INP_INDX]);
              #endregion
              break;

          case eBACnetSchedulerType.Calendar:
              #region Value Scheduler
              // The alternate-event key and exception-day flag keep their defaults, an empty
              // string and false.
              _refOutputKey = refOutputKey;
              #endregion
              break;

          case eBACnetSchedulerType.Unknown:
              throw new ApplicationException("Invalid scheduler type");
      }

      _refInputKey = refInputKey;
		}
    #endregion

    #region Properties

    string IFXSchedulerObjectInfo.RefAlternateEventKey
    {
      get { return _refAlternateEventKey; }
    }

    bool IFXSchedulerObjectInfo.IsRefExceptionDayConnected
    {
      get { return _exceptionDayConnected; }
    }

    eBACnetSchedulerType IFXSchedulerObjectInfo.Type
    {
      get 
      {
          // ObjectId is matched as exact text, so a padded value such as "1101 " falls through to
          // the exception.
          switch (((IFXObjectInfo)this).ObjectId)
          {
              case "1101":
                  return eBACnetSchedulerType.OnOff;
              case "1100":
                  return eBACnetSchedulerType.WeeklyOccupancy;
              case "1103":
                  return eBACnetSchedulerType.Calendar;
          }
          throw new Exception("Scheduler not managed");
      }      
    }

    #endregion
	}
}
