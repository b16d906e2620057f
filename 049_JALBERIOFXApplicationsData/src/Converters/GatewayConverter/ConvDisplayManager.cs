/*
 * Gathers the display info points in the application document whose targets may change during
 * conversion, then rewrites or removes their XML in ApplyChanges. The constructor scans every
 * Display node for page info points, application LED points and event points, each kind with its
 * own filter, and only IP nodes carrying an AMKey attribute are considered. ApplyChanges reads the
 * Deleted state of linked gateway objects, trends and events and the events manager's surviving
 * count. Those decisions must therefore be settled before it runs.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Utilities;
using System;
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvDisplayManager
    {
        XmlDocument m_oXmlDocApd;
        /// <summary>
        /// Info points kept for ApplyChanges, in document order per display: page points first,
        /// then LED points, then event points.
        /// </summary>
        List<ConvInfoPoint> m_oListInfoPoints = new List<ConvInfoPoint>();
        ConvTrendsManager m_oTrendsManager;
        ConvEventsManager m_oEventsManager;

        internal ConvDisplayManager(XmlDocument oXmlDocApd, ConvGwDevices oGwDevices, ConvTrendsManager oTrendsManager, ConvEventsManager oEventsManager, ConvAppObjects oAppObjects)
        {
            m_oTrendsManager = oTrendsManager;
            m_oEventsManager = oEventsManager;

            XmlNode oXmlNode = null;

            m_oXmlDocApd = oXmlDocApd;

            XmlNodeList oXmlNodeList = m_oXmlDocApd.SelectNodes("Configuration/Displays/Display");

            foreach (XmlNode oXmlNodeDisplay in oXmlNodeList)
            {
                // Page info points are kept when linked to a gateway output, a trend or an
                // application object output. Their deleted state is not checked here, unlike the
                // LED points below.
                XmlNodeList oXmlNodeIPAppList = oXmlNodeDisplay.SelectNodes("Application/PageGroups/PageGroup/Pages/Page/InfoPoints/IP");
                foreach (XmlNode oXmlNodeIP in oXmlNodeIPAppList)
                {
                    oXmlNode = oXmlNodeIP.Attributes["AMKey"];
                    if (oXmlNode != null)
                    {
                        ConvInfoPoint oConvInfoPoint = new ConvInfoPoint(oXmlNodeIP, oGwDevices, m_oTrendsManager, oEventsManager, oAppObjects);
                        if ((oConvInfoPoint.IsLinkedToGwObjectOutput) ||
                            (oConvInfoPoint.IsLinkedToTrend) ||
                            (oConvInfoPoint.IsLinkedToAppObjectOutput))
                        {
                            m_oListInfoPoints.Add(oConvInfoPoint);
                        }
                    }
                }

                // LED points consider only output links. A gateway-linked LED that is already
                // deleted is dropped, and trend links are not kept for LEDs.
                oXmlNodeIPAppList = oXmlNodeDisplay.SelectNodes("Application/AppLeds/AppLed/IP");
                foreach (XmlNode oXmlNodeIP in oXmlNodeIPAppList)
                {
                    oXmlNode = oXmlNodeIP.Attributes["AMKey"];
                    if (oXmlNode != null)
                    {
                        ConvInfoPoint oConvInfoPoint = new ConvInfoPoint(oXmlNodeIP, oGwDevices, m_oTrendsManager, m_oEventsManager, oAppObjects);
                        if ((oConvInfoPoint.IsLinkedToGwObjectOutput && !oConvInfoPoint.Deleted) ||
                            (oConvInfoPoint.IsLinkedToAppObjectOutput))
                        {
                            m_oListInfoPoints.Add(oConvInfoPoint);
                        }
                    }
                }

                // Event points are kept only when they refer to an event; every other link kind is
                // ignored for them.
                oXmlNodeIPAppList = oXmlNodeDisplay.SelectNodes("Application/Events/IP");
                foreach (XmlNode oXmlNodeIP in oXmlNodeIPAppList)
                {
                    oXmlNode = oXmlNodeIP.Attributes["AMKey"];
                    if (oXmlNode != null)
                    {
                        ConvInfoPoint oConvInfoPoint = new ConvInfoPoint(oXmlNodeIP, oGwDevices, m_oTrendsManager, m_oEventsManager, oAppObjects);
                        if (oConvInfoPoint.IsLinkedToEvent)
                        {
                            m_oListInfoPoints.Add(oConvInfoPoint);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The branches set a precedence: an application object output link wins, then a gateway
        /// output, then a trend, then an event, and a point linked in several ways is handled only
        /// by the first match. A deleted gateway-linked point is left untouched, while a point
        /// whose trend or event was deleted has its node removed.
        /// </summary>
        internal void ApplyChanges()
        {
            foreach (ConvInfoPoint oConvInfoPoint in m_oListInfoPoints)
            {
                if (oConvInfoPoint.IsLinkedToAppObjectOutput)
                {
                    oConvInfoPoint.UpdateXmlNode();
                }
                else if (oConvInfoPoint.IsLinkedToGwObjectOutput)
                {
                    if (!oConvInfoPoint.Deleted)
                    {
                        oConvInfoPoint.UpdateXmlNode();
                    }
                }
                else if (oConvInfoPoint.IsLinkedToTrend)
                {
                    if (oConvInfoPoint.LinkedTrend.Deleted)
                    {
                        oConvInfoPoint.DeleteXmlNode();
                    }
                    else
                    {
                        oConvInfoPoint.UpdateXmlNode();
                    }
                }
                else if (oConvInfoPoint.IsLinkedToEvent)
                {
                    if (oConvInfoPoint.LinkedEvent.Deleted)
                    {
                        oConvInfoPoint.DeleteXmlNode();
                    }
                    else
                    {
                        oConvInfoPoint.UpdateXmlNode();
                    }
                }
            }

            // Every display receives the same count, because one events manager covers all events
            // of the document.
            XmlNodeList oXmlNodeList = m_oXmlDocApd.SelectNodes("Configuration/Displays/Display");
            foreach (XmlNode oXmlNodeDisplay in oXmlNodeList)
            {
                XmlNode oXmlNodeEvents = oXmlNodeDisplay.SelectSingleNode("Application/Events");
                // Displays without an Application/Events node are skipped. The Index attribute is set
                // to the number of surviving events.
                if (oXmlNodeEvents != null && oXmlNodeEvents.Attributes["Index"] != null)
                {
                    oXmlNodeEvents.Attributes["Index"].Value = m_oEventsManager.GetEventCount().ToString();
                }
            }

        }
    }
}
