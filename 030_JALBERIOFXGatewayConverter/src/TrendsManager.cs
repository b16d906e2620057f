/*
 * Loads every Configuration/Trends_Area/Trends/Trend node into a Trend, in document order, passing
 * itself so each Trend can query this manager. ApplyChanges updates the node of each linked,
 * non-deleted trend once per ItemKey and deletes the nodes of later duplicates. GetTrendByKey maps
 * a key to a list position, and GetTrendIndex counts positions among non-deleted trends.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.GatewayConverter
{
    class TrendsManager
    {
        private XmlDocument   m_oXmlDocApd = null;
        private List<Trend>   m_oListTrends = new List<Trend>();

        internal TrendsManager(XmlDocument oXmlDocApd, GwDevices oGwDevices, AppObjects oAppObjects)
        {
            m_oXmlDocApd = oXmlDocApd;
            XmlNodeList oXmlNodeList = m_oXmlDocApd.SelectNodes(@"Configuration/Trends_Area/Trends/Trend");
            
            foreach (XmlNode oTrendNode in oXmlNodeList)
            {
                Trend oTrend = new Trend(oTrendNode, oGwDevices, this, oAppObjects);
                m_oListTrends.Add(oTrend);
            }
        }

        /// <summary>
        /// Same rule as events: keys A, B, A update the first two nodes and delete the third;
        /// unlinked or deleted trends are skipped.
        /// </summary>
        internal void ApplyChanges()
        {
            List<string> oListTrendKeys = new List<string>();

            foreach (Trend oTrend in m_oListTrends)
            {
                if (!oTrend.IsLinkedToGwObjectOutput && !oTrend.IsLinkedToAppObjectOutput) continue;

                if (oTrend.Deleted) continue;

                if (oListTrendKeys.Contains(oTrend.ItemKey)) 
                {
                    oTrend.DeleteXmlNode();
                }
                else
                {
                    oTrend.UpdateXmlNode();
                    oListTrendKeys.Add(oTrend.ItemKey);
                }
            }
        }

        /// <summary>
        /// Skips the first two characters and reads the digits up to a backslash or the end as a
        /// 1-based number. For example, "TR3" gives index 2 and "TR12\x" gives index 11. Deleted
        /// trends count here. A non-numeric part throws FormatException, and 0 or a number past the
        /// list throws ArgumentOutOfRangeException.
        /// </summary>
        internal Trend GetTrendByKey(string strTrendKey)
        {
            int     nTrendObjectNumber;
            string strTrendObjectNumber;
            int     nSeparator = strTrendKey.IndexOf('\\');
            if (nSeparator == -1)
            {
                strTrendObjectNumber = strTrendKey.Substring(2);
            }
            else
            {
                strTrendObjectNumber = strTrendKey.Substring(2, nSeparator - 2);
            }
            nTrendObjectNumber = int.Parse(strTrendObjectNumber);
            nTrendObjectNumber -= 1;
            return m_oListTrends[nTrendObjectNumber];
        }

        /// <summary>
        /// Counts the non-deleted trends before oTrend; a deleted or absent trend gets the total of
        /// non-deleted trends.
        /// </summary>
        internal int GetTrendIndex(Trend oTrend)
        {
            int nIndex = 0;
            foreach (Trend oCurTrend in m_oListTrends)
            {
                if (oCurTrend.Deleted) continue;
                if (oCurTrend == oTrend) break;
                nIndex++;
            }
            return nIndex;
        }
    }
}
