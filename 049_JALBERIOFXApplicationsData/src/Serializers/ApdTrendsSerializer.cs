/*
 * Writes a trend container as an XML subtree. Serialize creates the Trends_Area root with the unit
 * system, adds the Trends list built by pSave, and adds a TrendEvent from SaveTrendEvent only when
 * the container has one. pSave writes one Trend element per trend, and pSaveCondition adds its
 * optional start and stop conditions. Enum values such as mode and trigger type are written as
 * integers. Nodes are created from the given XmlDocument but are only returned, so the caller must
 * append them.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Services;
using JALBERIO.Common.Trends;
using JALBERIO.Common.UoM;

using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{
	public class ApdTrendsSerializer
	{
		#region Constants
		/// <summary>
		/// TrendUoM holds the container's UnitSystem as its ToString text, so it is the enum name
		/// rather than a number.
		/// </summary>
		protected const string XML_ATTR_TREND_UoM = "TrendUoM";
		protected const string XML_ELEM_TRENDS_AREA = "Trends_Area";

		protected const string XML_ATTR_ITEM_KEY = "ItemKey";
		protected const string XML_ATTR_DISPLAY_NAME = "DisplayName";
		protected const string XML_ATTR_TREND_MODE = "TrendMode";
        protected const string XML_ATTR_SAMPLE_PERIOD = "SamplePeriod";

        protected const string XML_ELEM_TRENDS = "Trends";
        protected const string XML_ELEM_TREND = "Trend";
        protected const string XML_ELEM_START_CONDITION = "StartCondition";
        protected const string XML_ELEM_STOP_CONDITION = "StopCondition";
        protected const string XML_ATTR_TRIGGER_TYPE = "TriggerType";
        protected const string XML_ATTR_VALUE = "Value";

        protected const string XML_ELEM_TREND_EVENT = "TrendEvent";
        protected const string XML_ELEM_EVENT_PRIORITIES = "NotificationPriorities";
        protected const string XML_ELEM_EVENT_NOTIFYPRIORITY = "NotificationPriority";
        protected const string XML_ATTR_EVENT_PRIORITY = "Priority";
        protected const string XML_ATTR_EVENT_SERVICE = "ServiceID";

        protected const string XML_ATTR_BROADCAST = "Broadcast";
        protected const string XML_ELEM_EVENT_STATES = "States";
        protected const string XML_ELEM_EVENT_STATE = "State";
        protected const string XML_ATTR_EVENT_STATE_DISPLAY_NAME = "DisplayName";
	    protected const string XML_ATTR_EVENT_STATE_VALUE = "Value";
		protected const string XML_ATTR_EVENT_STATE_NAME = "Name";
		protected const string XML_ATTR_EVENT_STATE_HIDDEN = "Hidden";
        /// <summary>
        /// The Broadcast attribute on each event state element is written with this private
        /// constant.
        /// </summary>
        const string XML_EVENT_STATE_BROADCAST = "Broadcast";
        const string XML_EVENT_STATE_ENABLED = "Enabled";

        const string XML_ELEM_PARAMETERS = "Parameters";
        const string XML_ELEM_PARAM = "Param";
        protected const string XML_ELEM_EVENT_TREATS = "Notifications";
        protected const string XML_ELEM_EVENT_TREAT = "Notification";
        protected const string XML_ATTR_TREAT_ID = "ServiceID";
        protected const string XML_ATTR_TREAT_MSG = "Message";
        protected const string XML_ATTR_TREAT_DEST = "DestinationKey";

        /// <summary>
        /// These unmarked constants are private, so subclasses cannot see them, unlike the
        /// protected names above.
        /// </summary>
        const string XML_ATTR_PARAM_VALUE = "Value";
        const string XML_ATTR_PARAM_KEY = "Key";
		#endregion

		#region API

		/// <summary>
		/// The returned element is not attached to xmldoc. oTrendContainer and its Trends list must
		/// be non-null, because pSave iterates the list directly.
		/// </summary>
		public virtual XmlElement Serialize(XmlDocument xmldoc, ITrendContainer oTrendContainer)
        {	
            XmlElement ret = xmldoc.CreateElement(XML_ELEM_TRENDS_AREA);
            ret.SetAttribute(XML_ATTR_TREND_UoM, oTrendContainer.UnitSystem.ToString());
            
            // stuffs for centralized trends
            ret.AppendChild(pSave(xmldoc, oTrendContainer.Trends));
            // trend event, if any
            if (oTrendContainer.TrendEvent != null)
            {
                // The trend event is appended after the Trends element, so a reader sees Trends
                // first and then the optional TrendEvent.
                XmlNode node = SaveTrendEvent(xmldoc, oTrendContainer.TrendEvent);
                ret.AppendChild(node);
            }
			return ret;
        }

        public XmlNode SaveTrendEvent(XmlDocument xmldoc, ITrendEvent oTrendEvent)
        {
            // The empty namespace URI creates an element in no namespace, matching the other nodes
            // made by XmlUtility.AddNode.
            XmlNode rootNode = xmldoc.CreateNode(XmlNodeType.Element, XML_ELEM_TREND_EVENT, "");
            XmlNode prioritiesNode = null;
            // A null priorities array writes no NotificationPriorities element, while an empty
            // array writes one with no children. The node stays detached until it is inserted at
            // the end.
            if (oTrendEvent.NotificationPriorities != null)
            {
                prioritiesNode = xmldoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT_PRIORITIES, "");
                // The bound i <= Length - 1 is the same as i < Length; for three priorities, i
                // runs 0, 1, 2.
                for (int i = 0; i <= oTrendEvent.NotificationPriorities.Length - 1; ++i)
                {
                    // Each attribute is passed as a "name=value" string, with the service type
                    // mapped through Converter.GetServiceID and the priority written with
                    // ToString.
                    XmlUtility.AddNode(xmldoc, prioritiesNode, XML_ELEM_EVENT_NOTIFYPRIORITY, null
                        , XML_ATTR_EVENT_SERVICE + "=" + Converter.GetServiceID(oTrendEvent.NotificationPriorities[i].ServiceType)
                        , XML_ATTR_EVENT_PRIORITY + "=" + oTrendEvent.NotificationPriorities[i].Priority.ToString()
                        );
                }
            }

            // States is added to rootNode right away, and it is written even when no state is
            // enabled.
            XmlNode statesNode = XmlUtility.AddNode(xmldoc, rootNode, XML_ELEM_EVENT_STATES);

            foreach (ITrendEventState state in oTrendEvent.States)
            {
                // Disabled states leave no element at all, so the output alone cannot distinguish
                // them from states that never existed.
                if (state.IsEnabled)
                {
                    // Broadcast is written as a numeric boolean string through
                    // BoolToNumericString. DisplayName uses ToString, so it must be non-null.
                    XmlNode stateNode = XmlUtility.AddNode(xmldoc, statesNode, XML_ELEM_EVENT_STATE, null
                                                    , XML_EVENT_STATE_BROADCAST + "=" + BaseConverter.BoolToNumericString(state.IsBroadcast)
                                                    , XML_ATTR_EVENT_STATE_DISPLAY_NAME + "=" + state.DisplayName.ToString());

                    // The Parameters element is always written for an enabled state, even when it
                    // has no parameters.
                    XmlNode paramsNode = XmlUtility.AddNode(xmldoc, stateNode, XML_ELEM_PARAMETERS);
                    foreach (IParameter param in state.EventParameters)
                        XmlUtility.AddNode(xmldoc, paramsNode, XML_ELEM_PARAM, null
                                           , XML_ATTR_PARAM_KEY + "=" + param.Key
                                           , XML_ATTR_PARAM_VALUE + "=" + param.Value.ToString());

                    // Unlike Parameters, the Notifications element is left out when Treatments is
                    // null or empty.
                    if (state.Treatments != null && state.Treatments.Count > 0)
                    {
                        XmlNode treatmentsNode = XmlUtility.AddNode(xmldoc, stateNode, XML_ELEM_EVENT_TREATS);
                        foreach (INotification notification in state.Treatments)
                            XmlUtility.AddNode(xmldoc, treatmentsNode, XML_ELEM_EVENT_TREAT, null
                                               , XML_ATTR_TREAT_ID + "=" + Converter.GetServiceID(notification.ServiceType)
                                               , XML_ATTR_TREAT_MSG + "=" + notification.Message.ToString()
                                               , XML_ATTR_TREAT_DEST + "=" + notification.DestinationKey);
                    }
                }
            }

            // InsertBefore puts NotificationPriorities ahead of States, although States was
            // attached first. The result is TrendEvent, then NotificationPriorities, then States.
            if (prioritiesNode != null)
                rootNode.InsertBefore(prioritiesNode, statesNode);
            
            return rootNode;
        }


		/// <summary>
		/// Creates the Trends element and adds one Trend per list entry, in list order. Mode is
		/// cast to int so it is written as a number, and SamplePeriod is written with ToString.
		/// </summary>
		XmlNode pSave(XmlDocument xmldoc, IList<ITrend> trends)
	    {
	        XmlNode retNode = xmldoc.CreateNode(XmlNodeType.Element, XML_ELEM_TRENDS, "");
	        // add all trends
	        foreach (ITrend trend in trends)
	        {
                XmlNode node = XmlUtility.AddNode(xmldoc, retNode, XML_ELEM_TREND, null
                                                     , XML_ATTR_ITEM_KEY + "=" + trend.Key
                                                     , XML_ATTR_DISPLAY_NAME + "=" + trend.DisplayName
                                                     , XML_ATTR_TREND_MODE + "=" + ((int)trend.Mode).ToString()
                                                     , XML_ATTR_SAMPLE_PERIOD + "=" + trend.SamplePeriod.ToString());
				// conditions
				if (trend.StartCondition != null)
                    pSaveCondition(trend.StartCondition, xmldoc, node, XML_ELEM_START_CONDITION);
				// Conditions become children of their Trend node, start before stop, and each one
				// is written only when non-null.
				if (trend.StopCondition != null)
                    pSaveCondition(trend.StopCondition, xmldoc, node, XML_ELEM_STOP_CONDITION);
	        }
	        return retNode;
	    }

	    /// <summary>
	    /// Adds an element named nodeName under fatherNode. ItemKey holds the linked item key,
	    /// reusing the attribute name that Trend uses for its own key. The trigger type is written
	    /// as its integer value and ValueAsByte as a decimal byte from 0 to 255.
	    /// </summary>
	    void pSaveCondition(ITriggerCondition condition,XmlDocument xmldoc, XmlNode fatherNode, string nodeName)
		{
            XmlUtility.AddNode(xmldoc, fatherNode, nodeName, null
                                , XML_ATTR_ITEM_KEY + "=" + condition.LinkedItemKey
                                , XML_ATTR_TRIGGER_TYPE + "=" + ((int)condition.TriggerConditionType).ToString()
                                , XML_ATTR_VALUE + "=" + condition.ValueAsByte.ToString());
		}
		#endregion
	}
}
