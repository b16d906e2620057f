/*
 * Reads the Events section of 4.x and 5.x documents. The root Configuration is handled as bus 1
 * and each slave configuration as the next bus. For each bus, the Device and FWVersion element
 * values are read, a parse event is raised, and the bus's events are registered under the key
 * "D<index>". Each event is added as either a system event or a logic event, and the handle the
 * builder returns is then used to attach that event's states and their notifications. The order
 * matters: the event must exist before its states, and a state before its notifications.
 */
using System;
using System.Collections.Generic;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Services;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Applications.Data
{
	public class EventsParserV4 : ISectionParser
	{
		#region ISectionParser Members

		public eApdSectionID ApdSectionID
		{
			get { return eApdSectionID.Events; }
		}

		public Version FromVersion
		{
			get { return new Version(4, 0, 0); }
		}

		public Version ToVersion
		{
			// One parser spans both 4.x and 5.x, because its upper bound is 5 with open minor and
			// build numbers.
			get { return new Version(5, Int32.MaxValue, Int32.MaxValue); }
		}

		public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			IEventsBuilder oEventsBuilder = oUnknownBuilder.QueryInterface<IEventsBuilder>();
			if( oEventsBuilder == null )
				return;

			Int32 nBusIndex = 1;
			XPathNavigator oNavigator = oXPathDocument.CreateNavigator();

			XPathNavigator oNavRoot = oNavigator.SelectSingleNode("Configuration");
			// Device name and firmware version are only passed on for system events. Logic events
			// use the item key instead.
			String strDeviceID = Utility.GetXmlElementValue(oNavRoot, "Device");
			String strDeviceFwVer = Utility.GetXmlElementValue(oNavRoot, "FWVersion");
			// The event for bus 1 is raised even when the master configuration contains no events.
			if (oParseEventHandler != null)
				oParseEventHandler.HandleEvent(eParseEvent.eParseApdEvents, nBusIndex);

			XPathNodeIterator oEventIterator = oNavRoot.Select("Events/Event");
			pParseEvents(oEventsBuilder, oEventIterator, nBusIndex, strDeviceID, strDeviceFwVer);
			oEventIterator = null;

			// slaves
			XPathNodeIterator oSlaveConfigIterator = oNavRoot.Select("SlaveConfigurations/Configuration");
			while (oSlaveConfigIterator.MoveNext())
			{
				nBusIndex++;

				// Each slave's own Device and FWVersion values replace the master's before its
				// events are parsed.
				strDeviceID = Utility.GetXmlElementValue(oSlaveConfigIterator.Current, "Device");
				strDeviceFwVer = Utility.GetXmlElementValue(oSlaveConfigIterator.Current, "FWVersion");
				if (oParseEventHandler != null)
					oParseEventHandler.HandleEvent(eParseEvent.eParseApdEvents, nBusIndex);

				XPathNodeIterator oEventNodeIterator = oSlaveConfigIterator.Current.Select("Events/Event");
				pParseEvents(oEventsBuilder, oEventNodeIterator, nBusIndex, strDeviceID, strDeviceFwVer);
			}
		}

		#endregion

		#region Private Methods

		protected void pParseEvents(IEventsBuilder oEventsBuilder, XPathNodeIterator oIteratorEvent, Int32 nDevAppID, String strDeviceID, String strDeviceFwVer)
		{
			// Example: bus index 2 gives "D2", the same key DisplaysParserV4 uses for that bus.
			String strNewDevAppKey = "D" + nDevAppID.ToString();

			// An event list is created only when at least one Event exists. Reading Count leaves
			// the iterator's position unchanged, so the loop below still starts at the first
			// event.
			if (oIteratorEvent.Count > 0)
				oEventsBuilder.AddEventList(strNewDevAppKey);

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
				// Collects one entry per NotificationPriority, pairing the service type with its
				// priority. Convert.ToInt32 throws FormatException if Priority is missing or not a
				// number.
				IList<INameValueCouple<Int32, eServiceType>> oNotifPriotList = new List<INameValueCouple<Int32, eServiceType>>();
				while (oNotifPriotIterator.MoveNext())
				{
					String strServiceId = oNotifPriotIterator.Current.GetAttribute("ServiceID", "");
					String strPriority = oNotifPriotIterator.Current.GetAttribute("Priority", "");

					eServiceType eServiceType = Converter.GetServiceType(strServiceId);
					INameValueCouple<Int32, eServiceType> oSPTuple = new NameValueCouple<Int32, eServiceType>(eServiceType, Convert.ToInt32(strPriority));
					oNotifPriotList.Add(oSPTuple);
				}

				eEventType eEventType = pGetEventTypeFromString(strEventType);

				IHandle<ILogicEvent> hLogicEvent = null;
				switch (eEventType)
				{
				case eEventType.System_event:
					hLogicEvent = oEventsBuilder.AddSystemEvent(strNewDevAppKey, strName, strDeviceID, strDeviceFwVer, oNotifPriotList, bSendToUi, bBroadcast);
					break;
				
				case eEventType.Logic_event:
					hLogicEvent = oEventsBuilder.AddLogicEvent(strNewDevAppKey, strName, strItemKeyNF, oNotifPriotList, bSendToUi, bBroadcast, bAckRequest);
					break;
				}

				// States
				XPathNodeIterator oStateIterator = oIteratorEvent.Current.Select("States/State");
				while (oStateIterator.MoveNext())
				{
					String strValue = oStateIterator.Current.GetAttribute("Value", "");
					Int32 nStateCode = Convert.ToInt32(strValue);
					String strDisplayName = oStateIterator.Current.GetAttribute("DisplayName", "");

					// States attach to the handle returned just above. The returned state handle
					// is then needed to add that state's notifications.
					IHandle<ILogicEventState> hState = oEventsBuilder.UpdateLogicEventState(hLogicEvent, nStateCode, strDisplayName, true);

					XPathNodeIterator oNotificationsIterator = oStateIterator.Current.Select("Notifications/Notification");
					while (oNotificationsIterator.MoveNext())
					{
						String strServiceID = oNotificationsIterator.Current.GetAttribute("ServiceID", "");
						String strMsg = oNotificationsIterator.Current.GetAttribute("Message", "");
						String strDestKey = oNotificationsIterator.Current.GetAttribute("DestinationKey", "");

						eServiceType eServiceType = Converter.GetServiceType(strServiceID);
						// The service ID string is mapped through Converter.GetServiceType. The
						// message and destination key are passed on as read, with an empty string
						// when the attribute is absent.
						oEventsBuilder.AddLogicEventStateNotification(hState, eServiceType, strMsg, strDestKey);
					}
				}
			}
		}

		/// <summary>
		/// Maps the Type attribute case-sensitively: "User" gives Logic_event and "System" gives
		/// System_event. Any other value, including an empty Type, triggers the assertion. If
		/// execution continues past it, the initial value Logic_event is returned.
		/// </summary>
		protected eEventType pGetEventTypeFromString(String strEventType)
		{
			eEventType eEventType = eEventType.Logic_event;

			switch (strEventType)
			{
			case "User":
				eEventType = eEventType.Logic_event;
				break;

			case "System":
				eEventType = eEventType.System_event;
				break;

			default:
				Check.Assert(false, "Not Implemented");
				break;
			}

			return eEventType;
		}

		#endregion
	}
}
