namespace JALBERIO.FX.Events
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using JALBERIO.Common.Events;
    using JALBERIO.Common.Items;
    using JALBERIO.Common.Services;
    using JALBERIO.Common.Types;
    using JALBERIO.Utilities.Generics;

	/// <summary>
	/// System Event factory implementation
	/// </summary>
	public class EventFactory : IEventFactory
	{
		#region Constants

		/// <summary>
		/// The event name max length.
		/// </summary>
		private const int K_MAX_EVENT_NAME_LENGTH = 30;

		#endregion // Constants

		#region Logical Methods

		/// <summary>
		/// Checks whether the enum type holds a state with the same value as the given state.
		/// </summary>
		/// <param name="oEnumType">The enum type to search.</param>
		/// <param name="oStateToFind">The state whose value is searched.</param>
		/// <returns>True if a state with the same value exists.</returns>
		private bool pStateExists(IEnumType oEnumType, IState oStateToFind)
		{
			// Compares values only, not names, so a state renamed in another type still counts as
			// existing.
			foreach (IState oState in oEnumType.States)
			{
				if (oState.Value == oStateToFind.Value)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Gets the full list of event states from a given item.
		/// </summary>
		/// <param name="oAppItem">The item whose states are read.</param>
		/// <returns>The list of event states.</returns>
		private IEnumerable<ILogicEventState> pGetEventStates(IApplicationItem oAppItem)
		{
			IList<ILogicEventState> oList = new List<ILogicEventState>();

			// An item type that is not an IEnumType gives null here, and the loop below then
			// throws unless an override supplies the states.
			IEnumType oStateTypes = (oAppItem.Type as IEnumType);
			IEnumType oOverridenItemType = (oAppItem.TypeOverride as IEnumType);

			if (oOverridenItemType != null)
			{
				// An enum type override replaces the item's own type completely; the two state
				// lists are never merged.
				oStateTypes = oOverridenItemType;
			}

			foreach(IState oState in oStateTypes.States)
			{
				// Each state name also becomes its display name, and values are narrowed to short
				// by CreateLogicEventState.
				oList.Add(this.CreateLogicEventState(oState.Value, oState.Name));
			}
			return oList;
		}

		/// <summary>
		/// Enables certain states based on the item's types and / or overriden types default states.
		/// </summary>
		/// <param name="oAppItem">The item whose types are read.</param>
		/// <param name="oStates">The states to enable.</param>
		private void pEnableDefaultStates(IApplicationItem oAppItem, IEnumerable<ILogicEventState> oStates)
		{
			IEnumType oStateTypes = (oAppItem.Type as IEnumType);
			IEnumType oOverridenItemType = (oAppItem.TypeOverride as IEnumType);
			List<int> oDefaultStates = new List<int>();
			// Without an override, the defaults come from the type's comma-separated DefaultStates
			// text, such as "1,3" giving 1 and 3.
			if (oOverridenItemType == null)
			{
				try
				{
					// A null string, a missing TypeInfo or a bad number lands in the empty catch;
					// values parsed before the failure are still kept, so "1,x,3" enables only 1.
					string sDefaultStates = oStateTypes.TypeInfo.DefaultStates;					
					foreach(string sDefaultState in sDefaultStates.Split(",".ToCharArray()))
					{
						oDefaultStates.Add(int.Parse(sDefaultState));
					}
				}
				catch
				{
				}
			}
			else
			{
				// With an override, every override state whose value also exists in the base type
				// counts as a default.
				foreach (IState oState in oOverridenItemType.States)
				{
					if (pStateExists(oStateTypes, oState))
					{
						oDefaultStates.Add(oState.Value);
					}
				}
			}

			foreach(ILogicEventState oState in oStates)
			{
				// States are only ever switched on here and never switched off, so enabled states
				// stay enabled.
				if (oDefaultStates.Contains(oState.Value))
				{
					oState.IsEnabled = true;
				}
			}
		}

		#endregion // Logical Methods

		#region IEventFectory Members

		/// <summary>
		/// Factory method that creates an object that implements INotifications.
		/// </summary>
		/// <returns>A new instance of INotifications</returns>
		public INotifications CreateNotifications()
		{
			return new Notifications();
		}

		/// <summary>
		/// Factory method that creates an object that implements a single notification.
		/// </summary>
		/// <param name="ServiceType">Defines the origin service type.</param>
		/// <param name="strMsg">Notification message that will be added in log.</param>
		/// <param name="strDestinationKey">The destination key will be the user logon name or the destination group name.
		/// When true, the bIsDestinationGroup value indicates if the strDestinationKey contains a group name or a user name.
		/// </param>
		/// <param name="bIsDestinationGroup">If true, indicates that strDestinationKey contains the group name.  The notification system
		/// will send the notification to all members of the group while won't be aware that the destination was a group or an user.</param>
		/// <returns>A new instance of INotification</returns>
		public INotification CreateNotification(eServiceType ServiceType, string strMsg, string strDestinationKey,
			bool bIsDestinationGroup)
		{
			INotification oNotification = new Notification(ServiceType, strMsg, strDestinationKey, bIsDestinationGroup);
			return oNotification;
		}

		/// <summary>
		/// Factory method that creates an object of type logic event state.
		/// </summary>
		/// <param name="nStateValue">A state value.</param>
		/// <param name="strStateName">The state name, also used as its display name.</param>
		/// <returns>A new instance of ILogicEventState.</returns>
		public ILogicEventState CreateLogicEventState(int nStateValue, string strStateName)
		{
			// The cast to short drops the high bits of values outside the short range, while
			// Convert.ToInt16 in the trend methods throws instead.
			LogicEventState oState = new LogicEventState(strStateName, strStateName, (short)nStateValue);
			return oState;
		}

		/// <summary>
		/// A method that creates an instance of NotificationTag.
		/// </summary>
		/// <param name="sFwName">The framework name.</param>
		/// <param name="sToolName">The tool name.</param>
		/// <param name="sDescription">The description.</param>
		/// <returns>A new instance of INotificationTag.</returns>
		public INotificationTag CreateNotificationTag(string sFwName, string sToolName, string sDescription)
		{
			NotificationTag oNotificationTag = new NotificationTag(sFwName, sToolName, sDescription);
			return oNotificationTag;
		}

		/// <summary>
		/// Factory method that creates a list of ILogicEventState objects.
		/// </summary>
		/// <param name="oStateList">A simple structure that holds name-value couples.</param>
		/// <returns>A list of newly instanciated ILogicEventState objects without treatments.</returns>
		public IEnumerable<ILogicEventState> CreateLogicEventStates(IEnumerable<INameValueCouple<int, string>> oStateList)
		{
			if (oStateList == null)
			{
				// A null input gives a null result rather than an empty list, so callers must
				// check for null.
				return null;
			}

			LogicEventState oState = null;
			IList<ILogicEventState> oLeStateList = new List<ILogicEventState>();

			foreach (INameValueCouple<int, string> oStateTuple in oStateList)
			{
				// New states have empty Treatments and are not enabled, which is the "without
				// treatments" in the summary.
				oState = new LogicEventState(oStateTuple.Name, oStateTuple.Name, (short)oStateTuple.Value);
				oLeStateList.Add(oState);
			}

			return oLeStateList;
		}

		/// <summary>
		/// Factory method that creates a new object of type ILogicEvent.
		/// </summary>
		/// <param name="strEventName">The new Event friendly name.</param>
		/// <param name="oAppItem">The item on which the logic event will be created.</param>
		/// <returns>A new instance of ILogicEvent.</returns>
		public ILogicEvent CreateLogicEvent(string strEventName, IApplicationItem oAppItem, bool bEnableDefaultStates)
		{			
			// States are read before the name is shortened, so a null type throws even for a valid
			// name.
			IEnumerable<ILogicEventState> oStates = pGetEventStates(oAppItem);

			if (strEventName.Length > K_MAX_EVENT_NAME_LENGTH)
			{
				// Names longer than 30 characters are cut to the first 30, with no marker that
				// text was lost.
				strEventName = strEventName.Substring(0, K_MAX_EVENT_NAME_LENGTH);
			}
			
			// UserLogicEvent copies oStates into its own list, but the elements are shared, so
			// enabling them afterwards still reaches the event.
			ILogicEvent oLogicEvent = new UserLogicEvent(strEventName,
				oAppItem.Key, null, oStates);

			//Enable default states only if Item was badly configured in engineering
			//Should only be used for data migration purposes when updating old projects incoherent projects to
			//a newer version.
			if (bEnableDefaultStates)
			{
				pEnableDefaultStates(oAppItem, oStates);
			}			

			// Events built from an item are never sent to the UI, are always broadcast, and have
			// no priorities.
			oLogicEvent.SendUI = false;
			oLogicEvent.Broadcast = true;

			return oLogicEvent;
		}

		/// <summary>
		/// Factory method that creates a new object of type ILogicEvent.
		/// </summary>
		/// <param name="strEventName">The new event friendly name.</param>
		/// <param name="strItemKey">The item on which the logic event will be create on.</param>
		/// <param name="arrNotificationPriority">The priorities the event will execute with. The notification will
		/// be treated by all services that are listed in the array.</param>
		/// <returns>A new instance of ILogicEvent.</returns>
		public ILogicEvent CreateLogicEvent(string strEventName, string strItemKey,
			INotificationPriority[] arrNotificationPriority, bool bSendUI,
            bool bBroadcast, bool bAckReq)
		{
			// A null name throws here, since its Length is read before any check.
			if (strEventName.Length > K_MAX_EVENT_NAME_LENGTH)
			{
				strEventName = strEventName.Substring(0, K_MAX_EVENT_NAME_LENGTH);
			}

			ILogicEvent oLogicEvent = new UserLogicEvent(strEventName, strItemKey,
				arrNotificationPriority, null);

			oLogicEvent.SendUI = bSendUI;
			oLogicEvent.Broadcast = bBroadcast;
			oLogicEvent.AckRequired = bAckReq;

			return oLogicEvent;
		}

		public ILogicEvent CreateSystemEvent(INotificationPriority[] arrNotificationPriority, bool bSendUI, bool bBroadcast)
		{
			// Every system event shares the same name and key, so the key cannot tell system
			// events apart.
			SystemEvent oSystemEvent = new SystemEvent("System Event", "255", arrNotificationPriority);

			oSystemEvent.SendUI = bSendUI;
			oSystemEvent.Broadcast = bBroadcast;
			// The SystemEvent override already ignores this setter.
			oSystemEvent.AckRequired = false;

			return oSystemEvent;
		}

		/// <summary>
		/// Factory method that creates a new object of type ITrendEvent.
		/// </summary>
		/// <returns>A new instance of ITrendEvent.</returns>
		public ITrendEvent CreateTrendEvent()
		{
			// Trend events have no priorities, and their AckRequired stays false through the
			// SystemEvent override.
			ITrendEvent oTrendEvent = new TrendEvent("Trend Event", "255", null);

			oTrendEvent.SendUI = false;
			oTrendEvent.Broadcast = true;
			oTrendEvent.AckRequired = false;

			return oTrendEvent;
		}

		/// <summary>
		/// Factory method that creates an object of type ITrendEventState.
		/// </summary>
		/// <param name="nStateValue">A state value.</param>
		/// <param name="strStateName">The state name, also used as its display name.</param>
		/// <returns>A new instance of ITrendEventState.</returns>
		public ITrendEventState CreateTrendEventState(int nStateValue, string strStateName)
		{
			return new TrendEventState(strStateName, strStateName, Convert.ToInt16(nStateValue));
		}

		/// <summary>
		/// Factory method that creates an object of type INotificationPriority.
		/// </summary>
		/// <param name="ServiceType">The service the priority applies to.</param>
		/// <param name="nPriority">The priority value.</param>
		/// <returns>A new instance of INotificationPriority.</returns>
		public INotificationPriority CreateNotificationPriority(eServiceType ServiceType, int nPriority)
		{
			INotificationPriority oPriority = new NotificationPriority();
			oPriority.ServiceType = ServiceType;
			// Priorities outside the short range are cut by the unchecked cast instead of raising
			// an error.
			oPriority.Priority = (short)nPriority;
			return oPriority;
		}

		/// <summary>
		/// Factory method that creates an object of type ITrendEventState.
		/// </summary>
		/// <param name="nStateValue">A state value.</param>
		/// <param name="strStateName">The state name, also used as its display name.</param>
		/// <param name="oParameters">The event parameters of the state.</param>
		/// <returns>A new instance of ITrendEventState.</returns>
		public ITrendEventState CreateTrendEventState(int nStateValue, string strStateName, IParameters oParameters)
		{
			return new TrendEventState(
                strStateName, 
                strStateName, 
                Convert.ToInt16(nStateValue),
                new Notifications(),
                oParameters);
		}

		#endregion
}
}
