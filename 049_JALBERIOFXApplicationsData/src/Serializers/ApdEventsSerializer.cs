/*
 * Builds one Events element for a device application, with one Event child per event, and returns
 * it without appending it anywhere. It returns null when there is nothing to write, so the caller
 * must check before appending. Each Event gets its attributes, an optional list of notification
 * priorities, and for logic events the enabled states with their notifications.
 */
using System.Collections.Generic;
using System.Xml;

using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    /// <summary>
    /// Writes the events of a device application as Events/Event, the form EventsParserV4/V6
    /// read back: only the enabled states are written, since the parsers enable every state
    /// they find.
    /// </summary>
    public class ApdEventsSerializer
    {
        protected const string XML_ELEM_EVENTS = "Events";
        protected const string XML_ELEM_EVENT = "Event";

        public XmlElement Serialize(XmlDocument destDoc, IList<IEvent> events)
        {
            XmlElement oEventsEl = null;

            // A null or empty list yields null, not an empty Events element.
            if (events != null && events.Count > 0)
            {
                oEventsEl = destDoc.CreateElement(XML_ELEM_EVENTS);
                foreach (IEvent oEvent in events)
                {
                    oEventsEl.AppendChild(pSerializeEvent(destDoc, oEvent));
                }
            }

            return oEventsEl;
        }

        private XmlElement pSerializeEvent(XmlDocument destDoc, IEvent oEvent)
        {
            // A system event is written with Type "System" and no ItemKey; every other type is
            // written as "User" with its ItemKey.
            bool bSystem = (oEvent.Type == eEventType.System_event);
            XmlElement oEventEl = destDoc.CreateElement(XML_ELEM_EVENT);

            oEventEl.SetAttribute("Name", oEvent.Name);
            if (!bSystem)
            {
                oEventEl.SetAttribute("ItemKey", oEvent.EventKey);
            }
            oEventEl.SetAttribute("Type", bSystem ? "System" : "User");
            // Booleans are written through BaseConverter.BoolToNumericString, not as "true" or
            // "false".
            oEventEl.SetAttribute("SendUI", BaseConverter.BoolToNumericString(oEvent.SendUI));
            oEventEl.SetAttribute("AckReq", BaseConverter.BoolToNumericString(oEvent.AckRequired));
            oEventEl.SetAttribute("Broadcast", BaseConverter.BoolToNumericString(oEvent.Broadcast));

            // Written whenever the list is not null, even if it is empty, giving an empty
            // NotificationPriorities element.
            if (oEvent.NotificationPriorities != null)
            {
                XmlElement oPrioritiesEl = XmlUtility.AddNode(destDoc, oEventEl, "NotificationPriorities");
                foreach (INotificationPriority oPriority in oEvent.NotificationPriorities)
                {
                    XmlElement oPriorityEl = XmlUtility.AddNode(destDoc, oPrioritiesEl, "NotificationPriority");
                    // The service type is stored as its id through Converter.GetServiceID, the
                    // same mapping used for notifications below.
                    oPriorityEl.SetAttribute("ServiceID", Converter.GetServiceID(oPriority.ServiceType));
                    oPriorityEl.SetAttribute("Priority", oPriority.Priority.ToString());
                }
            }

            ILogicEvent oLogicEvent = oEvent as ILogicEvent;
            // Only logic events carry states. The States element is written even when every state
            // is disabled, and then stays empty. Example: states 0 (enabled), 1 (disabled) and 2
            // (enabled) give State elements for 0 and 2.
            if (oLogicEvent != null && oLogicEvent.States != null)
            {
                XmlElement oStatesEl = XmlUtility.AddNode(destDoc, oEventEl, "States");
                foreach (ILogicEventState oState in oLogicEvent.States)
                {
                    if (!oState.IsEnabled)
                    {
                        continue;
                    }

                    XmlElement oStateEl = XmlUtility.AddNode(destDoc, oStatesEl, "State");
                    oStateEl.SetAttribute("Value", oState.Value.ToString());
                    oStateEl.SetAttribute("DisplayName", oState.DisplayName);

                    // Notifications is added only when the state has at least one treatment, so
                    // states without treatments carry no empty element.
                    if (oState.Treatments != null && oState.Treatments.Count > 0)
                    {
                        XmlElement oNotificationsEl = XmlUtility.AddNode(destDoc, oStateEl, "Notifications");
                        foreach (INotification oNotification in oState.Treatments)
                        {
                            XmlElement oNotificationEl = XmlUtility.AddNode(destDoc, oNotificationsEl, "Notification");
                            oNotificationEl.SetAttribute("ServiceID", Converter.GetServiceID(oNotification.ServiceType));
                            oNotificationEl.SetAttribute("Message", oNotification.Message);
                            oNotificationEl.SetAttribute("DestinationKey", oNotification.DestinationKey);
                        }
                    }
                }
            }

            return oEventEl;
        }
    }
}
