/*
 * Holds every network command that the database supplies as XML in a singleton built on first
 * access. Commands can be looked up by numeric ID, by enum value, by numeric string, or by
 * description without regard to case. Unlike IOModes, enumeration returns the whole list without
 * filtering, and the ID lookups return null instead of asserting when nothing matches.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Items;


namespace JALBERIO.FX.Devices.Gateway
{
    internal class N2Commands : IEnumerable<IN2ProtocolCommand>
    {
        #region Fields

        private static N2Commands ms_oInstance;

        /// <summary>
        /// Filled only by the constructor. Lookups scan it in order and return the first match.
        /// </summary>
        protected IList<IN2ProtocolCommand> m_oListN2Cmds = new List<IN2ProtocolCommand>();
        #endregion

        private N2Commands()
        {
            // Now we read the aditional Network Cmds fromm dB
            foreach (XmlNode oNode in DBase.GetInstance().XmlN2Cmds)
            {
                m_oListN2Cmds.Add(new N2Command(oNode));
            }
        }

        internal static N2Commands Instance
        {
            get
            {
                if (ms_oInstance == null)
                    ms_oInstance = new N2Commands();

                return ms_oInstance;
            }
        }

        public IN2ProtocolCommand this[int nID]
        {
            get
            {
                // Each item is cast to N2Command, which holds because the constructor adds only
                // N2Command instances.
                foreach (N2Command oItem in this.m_oListN2Cmds)
                {
                    if (oItem.ID == nID)
                        return oItem;
                }
                return null;
            }
        }
        
        internal IN2ProtocolCommand this[eN2ProtocolCommand eProtocolCmd]
        {
            get
            {
                // Looks up the command whose ID equals the enum's integer value. It does not use
                // ToEnum's mapping, so it finds a command only where those numbers coincide.
                return this[(int)eProtocolCmd];
            }
        }

        internal IN2ProtocolCommand this[string strID]
        {
            get
            {
                // int.Parse throws on a null or non-numeric string, whereas the IOModes string
                // indexer turns null into ID 0.
                int nID = int.Parse(strID);
                return this[nID];
            }
        }

        internal IN2ProtocolCommand GetItemFromDex(String strDescription)
        {
            foreach (N2Command oItem in this.m_oListN2Cmds)
            {
                if (String.Compare(oItem.Description, strDescription, true) == 0)
                    return oItem;
            }
            return null;
        }
        #region IEnumerable<INetworkCmd> Members

        public IEnumerator<IN2ProtocolCommand> GetEnumerator()
        {
            // Returns every command, including any with an ID of 0 or below.
            return this.m_oListN2Cmds.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.m_oListN2Cmds.GetEnumerator();
        }

        #endregion
    }
}
