/*
 * Reads Events for 6.x and every later version, one DeviceApplication at a time. Each
 * application's events are registered under that application's own Key. Device name and firmware
 * version come from attributes of its Device child element, not from Configuration-level elements.
 * The per-event logic matches the 4.x parser: an optional event list, then system or logic events,
 * then their states and notifications. An unrecognised event Type throws NotSupportedException
 * instead of falling back to a default.
 */
using System;
using System.Collections.Generic;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Services;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Applications.Data
{
	public class EventsParserV6 : ISectionParser
	{
		#region ISectionParser Members

		public eApdSectionID ApdSectionID
		{
			get { return eApdSectionID.Events; }
		}

		public Version FromVersion
		{
			get { return new Version(6, 0, 0); }
		}

		public Version ToVersion
		{
			get { return new Version(Int32.MaxValue, Int32.MaxValue, Int32.MaxValue); }
		}

		public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			IEventsBuilder oEventsBuilder = oUnknownBuilder.QueryInterface<IEventsBuilder>();
			if (oEventsBuilder == null)
				return;

			// Starts at 0 and is raised for every application, whether or not it has events, so
			// the first application reports 1 and positions are preserved.
			Int32 nBusIndex = 0;
			XPathNavigator oNavigator = oXPathDocument.CreateNavigator();

			XPathNodeIterator oDeviceAppIterator = oNavigator.Select("Configuration/DeviceApplications/DeviceApplication");
			while (oDeviceAppIterator.MoveNext())
			{
				String strDevAppKey = oDeviceAppIterator.Current.GetAttribute("Key", "");

				nBusIndex++; // For backward compatibility only

				// Device details are read for every application before checking for Events. They
				// are used only when a system event is added.
				XPathNavigator oNavDev = oDeviceAppIterator.Current.SelectSingleNode("Device");
				String strDeviceID = oNavDev.GetAttribute("Name", "");
				String strDeviceFwVer = oNavDev.GetAttribute("FwVersion", "");

				XPathNavigator oNavEvent = oDeviceAppIterator.Current.SelectSingleNode("Events");
				// Applications without an Events element get neither a parse event nor an event
				// list.
				if (oNavEvent != null)
				{
					if (oParseEventHandler != null)
						oParseEventHandler.HandleEvent(eParseEvent.eParseApdEvents, nBusIndex);

					XPathNodeIterator oEventIterator = oNavEvent.Select("Event");
					pParseEvents(oEventsBuilder, oEventIterator, strDevAppKey, strDeviceID, strDeviceFwVer);
				}
			}
		}

		#endregion

		#region Private Methods

		protected void pParseEvents(IEventsBuilder oEventsBuilder, XPathNodeIterator oIteratorEvent, String strDevAppKey, String strDeviceID, String strDeviceFwVer)
		{
			// Count does not move the iterator, so the event list is created once and MoveNext
			// below still begins at the first event.
			if (oIteratorEvent.Count > 0)
				oEventsBuilder.AddEventList(strDevAppKey);

			while (oIteratorEvent.MoveNext())
			{
				// Defaults
				Boolean bBroadcast = (oIteratorEvent.Current.GetAttribute("Broadcast", "") != "0");	// [Default false]
				String strEventType = oIteratorEvent.Current.GetAttribute("Type", "");				// [Default User]
				Boolean bSendToUi = (oIteratorEvent.Current.GetAttribute("SendUI", "") != "0");		// [Default false]
				Boolean bAckRequest = (oIteratorEvent.Current.GetAttribute("AckReq", "") != "0");	// [Default false]
				String strName = oIteratorEvent.Current.GetAttribute("Name", "");
				String strItemKeyNF = oIteratorEvent.Current.GetAttribute("ItemKey", "");

				// Notification Priorities
				XPathNodeIterator oNotifPriotIterator = oIteratorEvent.Current.Select("NotificationPriorities/NotificationPriority");
				IList<INameValueCouple<Int32, eServiceType>> oNotifPriotList = new List<INameValueCouple<Int32, eServiceType>>();
				while (oNotifPriotIterator.MoveNext())
				{
					String strServiceId = oNotifPriotIterator.Current.GetAttribute("ServiceID", "");
					String strPriority = oNotifPriotIterator.Current.GetAttribute("Priority", "");

					eServiceType eServiceType = Converter.GetServiceType(strServiceId);
					// The pair holds the mapped service type and the priority, for example
					// ServiceID "x" with Priority "3" becoming (GetServiceType("x"), 3). Priority
					// text that is not a number throws FormatException.
					INameValueCouple<Int32, eServiceType> oSPTuple = new NameValueCouple<Int32, eServiceType>(eServiceType, Convert.ToInt32(strPriority));
					oNotifPriotList.Add(oSPTuple);
				}

				eEventType eEventType = pGetEventTypeFromString(strEventType);

				IHandle<ILogicEvent> hLogicEvent = null;
				// pGetEventTypeFromString either returns one of these two cases or throws, so
				// hLogicEvent is always set before the states are processed.
				switch (eEventType)
				{
				case eEventType.System_event:
					hLogicEvent = oEventsBuilder.AddSystemEvent(strDevAppKey, strName, strDeviceID, strDeviceFwVer, oNotifPriotList, bSendToUi, bBroadcast);
					break;

				case eEventType.Logic_event:
					hLogicEvent = oEventsBuilder.AddLogicEvent(strDevAppKey, strName, strItemKeyNF, oNotifPriotList, bSendToUi, bBroadcast, bAckRequest);
					break;
				}

				// States
				XPathNodeIterator oStateIterator = oIteratorEvent.Current.Select("States/State");
				while (oStateIterator.MoveNext())
				{
					String strValue = oStateIterator.Current.GetAttribute("Value", "");
					// State codes must be integer text. Convert.ToInt32 throws for a missing
					// Value, because that reads as an empty string.
					Int32 nStateCode = Convert.ToInt32(strValue);
					String strDisplayName = oStateIterator.Current.GetAttribute("DisplayName", "");

					IHandle<ILogicEventState> hState = oEventsBuilder.UpdateLogicEventState(hLogicEvent, nStateCode, strDisplayName, true);

					XPathNodeIterator oNotificationsIterator = oStateIterator.Current.Select("Notifications/Notification");
					while (oNotificationsIterator.MoveNext())
					{
						String strServiceID = oNotificationsIterator.Current.GetAttribute("ServiceID", "");
						String strMsg = oNotificationsIterator.Current.GetAttribute("Message", "");
						String strDestKey = oNotificationsIterator.Current.GetAttribute("DestinationKey", "");

						eServiceType eServiceType = Converter.GetServiceType(strServiceID);
						// Each notification is bound to the state handle created in the enclosing
						// loop.
						oEventsBuilder.AddLogicEventStateNotification(hState, eServiceType, strMsg, strDestKey);
					}
				}
			}
		}

		/// <summary>
		/// The match is case-sensitive, so "user" or a missing Type throws NotSupportedException
		/// and aborts the rest of this section.
		/// </summary>
		protected eEventType pGetEventTypeFromString(String strEventType)
		{
			eEventType eReturnValue = eEventType.Logic_event;

			switch (strEventType)
			{
			case "User":
				eReturnValue = eEventType.Logic_event;
				break;

			case "System":
				eReturnValue = eEventType.System_event;
				break;

			default:
				throw new NotSupportedException("Case not implemented.");
			}

			return eReturnValue;
		}

		#endregion
	}
}
