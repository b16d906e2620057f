using System;

using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.Items;
using JALBERIO.Common.Services;

namespace JALBERIO.Common.Events
{
	/// <summary>
	/// This interface defines the functionalities exposed by the factory that instantiate the events
	/// </summary>
    [Factory]
	public interface IEventFactory
	{
		/// <summary>
		/// With this method you can create an Event with UserDefined state.
        /// High and Normal states are also created by default.
		/// </summary>
		/// <param name="strEventName">IEvent display Name</param>
		/// <param name="oAppItem">Application item</param>
		/// <param name="bEnableDefaultStates">True if you want to enable default states, false to disable it</param>
		/// <returns>The new Logic IEvent</returns>
		ILogicEvent CreateLogicEvent(string strEventName, IApplicationItem oAppItem, bool bEnableDefaultStates);

		/// <summary>
		/// With this method you can create an Event with UserDefined state.
        /// High and Normal states are also created by default.
		/// </summary>
		/// <param name="strEventName">IEvent display Name</param>
		/// <param name="strItemKey">Application item key</param>
		/// <param name="arrNotificationPriority">IEvent notification priorities</param>
		/// <param name="bSendUI">True if the IEvent has to be displayed in the UI</param>
		/// <param name="bBroadcast">True if the IEvent has to be broadcast on other network participants</param>
		/// <param name="bAckReq">True if the IEvent requires an explicit user acknowledge</param>
		/// <returns>The new Logic IEvent</returns>
		ILogicEvent CreateLogicEvent(string strEventName, string strItemKey, INotificationPriority[] arrNotificationPriority,
			bool bSendUI, bool bBroadcast, bool bAckReq);

		/// <summary>
		/// Creates a new system IEvent that internally declares DMA priorities as well as UI and Broadcast flags.
		/// </summary>
		/// <param name="arrNotificationPriority">IEvent notification priorities. It cannot be null.</param>
		/// <param name="bSendUI">True if the IEvent has to be displayed in the UI.</param>
		/// <param name="bBroadcast">True if the IEvent has to be broadcast on other network participants.</param>
		/// <returns>The new IEvent.</returns>
		ILogicEvent CreateSystemEvent(INotificationPriority[] arrNotificationPriority, bool bSendUI, bool bBroadcast);

		/// <summary>
		/// With this method you can create a standard Trend IEvent
		/// </summary>
		/// <returns></returns>
		ITrendEvent CreateTrendEvent();

		/// <summary>
		/// With this method you can create a trend IEvent state
		/// </summary>
		/// <param name="nStateValue">IEvent state value</param>
        /// <param name="strStateName">IEvent state display name</param>
		/// <param name="oParameters">IEvent parameters</param>
		/// <returns></returns>
		ITrendEventState CreateTrendEventState(int nStateValue, string strStateName, IParameters oParameters);

		/// <summary>
		/// With this method you can create a IEvent state
		/// </summary>
		/// <param name="nStateValue">IEvent status value</param>
		/// <param name="strStateName">IEvent state display name</param>
		/// <returns></returns>
		ILogicEventState CreateLogicEventState(int nStateValue, string strStateName);

		/// <summary>
		/// With this method you can create a IEvent priority
		/// </summary>
		/// <param name="ServiceType">Service type</param>
		/// <param name="nPriority">Service priority</param>
		/// <returns></returns>
		INotificationPriority CreateNotificationPriority(eServiceType ServiceType, int nPriority);

		/// <summary>
		/// With this method you can create an empty collection of notifications
		/// </summary>
		/// <returns></returns>
		INotifications CreateNotifications();

		/// <summary>
		/// With this method you can create a Notification
		/// </summary>
		/// <param name="ServiceType"></param>
		/// <param name="strMsg"></param>
		/// <param name="strDestinationKey"></param>
		/// <param name="bIsDestinationGroup"></param>
		/// <returns></returns>
		INotification CreateNotification(eServiceType ServiceType, String strMsg, String strDestinationKey, Boolean bIsDestinationGroup);

		/// <summary>
		/// With this method you can create a notification tag
		/// </summary>
		/// <param name="sFwName"></param>
		/// <param name="sToolName"></param>
		/// <param name="sDescription"></param>
		/// <returns></returns>
        INotificationTag CreateNotificationTag(String sFwName, String sToolName, String sDescription);
	}
}
