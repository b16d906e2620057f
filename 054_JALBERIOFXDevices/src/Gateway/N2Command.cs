/*
 * Represents one network protocol command built from an XML node's ID and Description attributes,
 * and translates its numeric ID into the protocol command enum. ToEnum is not one-to-one, because
 * two IDs share the Read value.
 */
using System;
using System.Xml;

using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Items;

using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Devices.Gateway
{
    [Serializable()]
    internal class N2Command : IN2ProtocolCommand
    {
        #region Fields

        protected int m_nID;
        protected string m_strDescription;

        #endregion
        #region Properties

        public int ID
        {
            get { return m_nID; }
        }

        public string Description
        {
            get { return m_strDescription; }
        }

        #endregion

        internal N2Command(XmlNode oXmlNode)
        {
            // A missing attribute causes a NullReferenceException, and an ID that is not an
            // integer makes int.Parse throw.
            m_nID = int.Parse(oXmlNode.Attributes["ID"].Value);
            m_strDescription = oXmlNode.Attributes["Description"].Value;
        }

        public eN2ProtocolCommand ToEnum()
        {
            // The -1 value marks an unmapped ID so the assertion below can detect it. IDs 1 and 3
            // both give Read, and an ID of 4 stays -1 and trips the assertion.
            eN2ProtocolCommand eMode = (eN2ProtocolCommand)(-1);
            switch (m_nID)
            {
                case 0:
                    eMode = eN2ProtocolCommand.Write;
                    break;

                case 1:
                case 3:
                    eMode = eN2ProtocolCommand.Read;
                    break;

                case 2:
                    eMode = eN2ProtocolCommand.ReadTemp;
                    break;
            }
            Check.Assert((int)eMode != -1, "N2Command.ToEnum() - Invalid Command ID");
            return eMode;
        }

        public override string ToString()
        {
            return m_strDescription;
        }
    }
}
