/*
 * Collects the info points of every display in the configuration document that link to gateway
 * object outputs, app object outputs, trends or events, and later updates or removes their XML
 * nodes to match. The constructor walks three node sets per display (page info points, app LEDs
 * and event info points). It builds an InfoPoint for each node with an AMKey attribute and keeps
 * only those whose links pass that set's filter. ApplyChanges then decides per kept info point
 * whether to update or delete its node. Finally it writes the events manager's count of
 * non-deleted events into each display's Application/Events Index attribute, so it reflects
 * whatever Deleted flags the events hold when ApplyChanges runs.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.GatewayConverter
{
    class DisplayManager
    {
        /// <summary>
        /// ApplyChanges searches this document again to find the displays whose Events Index it
        /// rewrites.
        /// </summary>
        private XmlDocument m_oXmlDocApd = null;
        /// <summary>
        /// Holds only the info points that passed the constructor's filters, in display order and,
        /// within a display, pages first, then LEDs, then events.
        /// </summary>
        private List<InfoPoint> m_oListInfoPoints = new List<InfoPoint>();

        private TrendsManager m_oTrendsManager = null;
        private EventsManager m_oEventsManager = null;

        internal DisplayManager(XmlDocument oXmlDocApd,
                                GwDevices    oGwDevices,
                                TrendsManager  oTrendsManager,
                                EventsManager  oEventsManager,
                                AppObjects   oAppObjects)
        {
            m_oTrendsManager = oTrendsManager;
            m_oEventsManager = oEventsManager;

            XmlNode oXmlNode_AMKey = null;

            m_oXmlDocApd = oXmlDocApd;

            XmlNodeList oXmlNodeList_Displays = m_oXmlDocApd.SelectNodes(@"Configuration/Displays/Display");
            foreach (XmlNode oXmlNode_Display in oXmlNodeList_Displays)
            {
                // Page info points are kept when linked to a gateway object output, a trend or an
                // app object output; their Deleted state is not checked here, and ApplyChanges
                // handles it instead.
                XmlNodeList oXmlNodeList_InfoPoints = oXmlNode_Display.SelectNodes(@"Application/PageGroups/PageGroup/Pages/Page/InfoPoints/IP");
                foreach (XmlNode oXmlNode_IP in oXmlNodeList_InfoPoints)
                {
                    oXmlNode_AMKey = oXmlNode_IP.Attributes["AMKey"];
                    // IP nodes without an AMKey attribute are skipped without building an
                    // InfoPoint.
                    if (oXmlNode_AMKey == null) continue;

                    InfoPoint oInfoPoint = new InfoPoint(oXmlNode_IP, oGwDevices, m_oTrendsManager, oEventsManager, oAppObjects);
                    if (  oInfoPoint.IsLinkedToGwObjectOutput
                       || oInfoPoint.IsLinkedToTrend
                       || oInfoPoint.IsLinkedToAppObjectOutput
                       )
                    {
                        m_oListInfoPoints.Add(oInfoPoint);
                    }
                }
                ;
                oXmlNodeList_InfoPoints = oXmlNode_Display.SelectNodes(@"Application/AppLeds/AppLed/IP");
                foreach (XmlNode oXmlNode_IP in oXmlNodeList_InfoPoints)
                {
                    oXmlNode_AMKey = oXmlNode_IP.Attributes["AMKey"];
                    if (oXmlNode_AMKey == null) continue;

                    InfoPoint oInfoPoint = new InfoPoint(oXmlNode_IP, oGwDevices, m_oTrendsManager, m_oEventsManager, oAppObjects);
                    // LED info points linked to a gateway output are dropped here if already
                    // deleted; trend or event links alone do not qualify an LED.
                    if (   (oInfoPoint.IsLinkedToGwObjectOutput && !oInfoPoint.Deleted)
                        || (oInfoPoint.IsLinkedToAppObjectOutput)
                       )
                    {
                        m_oListInfoPoints.Add(oInfoPoint);
                    }
                }
                ;
                oXmlNodeList_InfoPoints = oXmlNode_Display.SelectNodes(@"Application/Events/IP");
                foreach (XmlNode oXmlNode_IP in oXmlNodeList_InfoPoints)
                {
                    oXmlNode_AMKey = oXmlNode_IP.Attributes["AMKey"];
                    if (oXmlNode_AMKey == null) continue;

                    InfoPoint oInfoPoint = new InfoPoint(oXmlNode_IP, oGwDevices, m_oTrendsManager, m_oEventsManager, oAppObjects);
                    // Event info points are kept only when linked to an event.
                    if (  oInfoPoint.IsLinkedToEvent
                       )
                    {
                        m_oListInfoPoints.Add(oInfoPoint);
                    }
                }
            }
        }

        internal void ApplyChanges()
        {
            // The branch order sets precedence: an info point with several links is handled by the
            // first that matches, in the order app object output, gateway output, trend, event.
            foreach (InfoPoint oInfoPoint in m_oListInfoPoints)
            {
                if (oInfoPoint.IsLinkedToAppObjectOutput)
                {
                    oInfoPoint.UpdateXmlNode();
                }
                else
                if (oInfoPoint.IsLinkedToGwObjectOutput)
                {
                    // Deleted gateway-linked info points are left as they are, neither updated nor
                    // removed.
                    if (oInfoPoint.Deleted) continue;
                    oInfoPoint.UpdateXmlNode();
                }
                else 
                if (oInfoPoint.IsLinkedToTrend)
                {
                    // A trend-linked info point's node is removed when its trend is deleted,
                    // otherwise updated; events below follow the same rule.
                    if (oInfoPoint.LinkedTrend.Deleted)
                    {
                        oInfoPoint.DeleteXmlNode();
                    }
                    else
                    {
                        oInfoPoint.UpdateXmlNode();
                    }
                }
                else if (oInfoPoint.IsLinkedToEvent)
                {
                    if (oInfoPoint.LinkedEvent.Deleted)
                    {
                        oInfoPoint.DeleteXmlNode();
                    }
                    else
                    {
                        oInfoPoint.UpdateXmlNode();
                    }
                }
            }

            // Example: with 5 events of which 2 are deleted, each display's Events Index becomes
            // "3".
            XmlNodeList oXmlNodeList_Displays = m_oXmlDocApd.SelectNodes(@"Configuration/Displays/Display");
            foreach (XmlNode oXmlNode_Display in oXmlNodeList_Displays)
            {
                XmlNode oXmlNode_EventsApp = oXmlNode_Display.SelectSingleNode("Application/Events");
                // SelectSingleNode returns null when a display has no Application/Events node, and
                // such a display is then skipped.
                if (oXmlNode_EventsApp != null && oXmlNode_EventsApp.Attributes["Index"] != null)
                {
                    oXmlNode_EventsApp.Attributes["Index"].Value = m_oEventsManager.GetEventCount().ToString();
                }
            }
        }
    }
}
