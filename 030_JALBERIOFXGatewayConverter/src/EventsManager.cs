/*
 * Loads every Configuration/Events/Event node into an Event, in document order, passing itself so
 * each Event can query this manager. ApplyChanges updates the node of each linked, non-deleted
 * event once per ItemKey and deletes the nodes of later events with a key already seen. The index
 * and count helpers skip deleted events, so they give positions and totals as if deleted events
 * were gone.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.GatewayConverter
{
    class EventsManager
    {
        private XmlDocument m_oXmlDocApd = null;
        private List<Event> m_oListEvents = new List<Event>();

        internal EventsManager(XmlDocument oXmlDocApd,
                               GwDevices   oGwDevices,
                               AppObjects  oAppObjects)
        {
            m_oXmlDocApd = oXmlDocApd;
            XmlNodeList oXmlNodeList = m_oXmlDocApd.SelectNodes(@"Configuration/Events/Event");

            foreach (XmlNode oEventNode in oXmlNodeList)
            {
                Event oEvent = new Event(oEventNode, oGwDevices, this, oAppObjects);
                m_oListEvents.Add(oEvent);
            }
        }

        /// <summary>
        /// Example: three linked, non-deleted events with keys A, B, A update the first two nodes
        /// and delete the third; unlinked or deleted events are not touched.
        /// </summary>
        internal void ApplyChanges()
        {
            List<string> oListEventKeys = new List<string>();

            foreach (Event oEvent in m_oListEvents)
            {
                if (!oEvent.IsLinkedToGwObjectOutput && !oEvent.IsLinkedToAppObjectOutput) continue;

                if (oEvent.Deleted) continue;

                if (oListEventKeys.Contains(oEvent.ItemKey))
                {
                    oEvent.DeleteXmlNode();
                }
                else
                {
                    oEvent.UpdateXmlNode();
                    oListEventKeys.Add(oEvent.ItemKey);
                }
            }
        }

        /// <summary>
        /// Indexes the full list, deleted events included, unlike GetEventIndex; an index outside
        /// the list throws ArgumentOutOfRangeException.
        /// </summary>
        internal Event GetEvent(int nIndex)
        {
            return m_oListEvents[nIndex];
        }

        /// <summary>
        /// Counts the non-deleted events before oEvent, e.g. list [E0, E1 deleted, E2] gives 1 for
        /// E2; if oEvent is deleted or absent, the result is the total of non-deleted events.
        /// </summary>
        internal int GetEventIndex(Event oEvent)
        {
            int nIndex = 0;
            foreach (Event oCurEvent in m_oListEvents)
            {
                if (oCurEvent.Deleted) continue;
                if (oCurEvent == oEvent) break;
                nIndex++;
            }
            return nIndex;
        }

        internal int GetEventCount()
        {
            int nCount = 0;
            foreach (Event oCurEvent in m_oListEvents)
            {
                if (!oCurEvent.Deleted) nCount++;
            }
            return nCount;
        }
    }
}
