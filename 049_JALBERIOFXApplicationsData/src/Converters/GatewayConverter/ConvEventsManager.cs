/*
 * Builds one ConvEvent for each Configuration/Events/Event node in document order and passes
 * itself to each one, so an event can ask for its own index. ApplyChanges writes back rebuilt keys
 * and removes duplicates. Index and count both skip deleted events, so they match the node order
 * that remains after removal.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Utilities;
using System;
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvEventsManager
    {
        XmlDocument m_oXmlDocApd;
        List<ConvEvent> m_oListEvents = new List<ConvEvent>();

        internal ConvEventsManager(XmlDocument oXmlDocApd, ConvGwDevices oGwDevices, ConvAppObjects oAppObjects)
        {
            m_oXmlDocApd = oXmlDocApd;

            XmlNodeList oXmlNodeEventList = m_oXmlDocApd.SelectNodes("Configuration/Events/Event");
            foreach (XmlNode oXmlNodeEvent in oXmlNodeEventList)
            {
                ConvEvent oConvEvent = new ConvEvent(oXmlNodeEvent, oGwDevices, this, oAppObjects);
                m_oListEvents.Add(oConvEvent);
            }
        }

        /// <summary>
        /// The first event to produce a given rebuilt key keeps its node; later events with the
        /// same key are deleted. For example, two old gateway events that map to the same new
        /// output leave only the first. Unlinked events are neither updated nor counted as
        /// duplicates.
        /// </summary>
        internal void ApplyChanges()
        {
            List<String> oListRefItemKey = new List<String>();
            foreach (ConvEvent oConvEvent in m_oListEvents)
            {
                if (oConvEvent.IsLinkedToGwObjectOutput ||
                    oConvEvent.IsLinkedToAppObjectOutput)
                {
                    if (!oConvEvent.Deleted)
                    {
                        if(oListRefItemKey.Contains(oConvEvent.ItemKey))
                            oConvEvent.DeleteXmlNode();
                        else
                        {
                            oConvEvent.UpdateXmlNode();
                            oListRefItemKey.Add(oConvEvent.ItemKey);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Indexes the raw list, which still includes deleted events, so this index can differ from
        /// ConvEvent.Index.
        /// </summary>
        internal ConvEvent GetEvent(int nIndex)
        {
            return m_oListEvents[nIndex];
        }

        /// <summary>
        /// Counts the surviving events that come before oEvent. With events A (deleted), B and C, C
        /// gets index 1. A deleted or unknown event is never matched, so it gets the total
        /// surviving count.
        /// </summary>
        internal int GetEventIndex(ConvEvent oEvent)
        {
            int nIndex = 0;
            foreach (ConvEvent oConvEvent in m_oListEvents)
            {
                if (!oConvEvent.Deleted)
                {
                    if (oConvEvent == oEvent)
                        break;
                    nIndex++;
                }
            }

            return nIndex;
        }

        internal int GetEventCount()
        {
            int nCount = 0;
            foreach (ConvEvent oConvEvent in m_oListEvents)
            {
                if (!oConvEvent.Deleted)
                {
                    nCount++;
                }
            }
            return nCount;
        }
    }
}
