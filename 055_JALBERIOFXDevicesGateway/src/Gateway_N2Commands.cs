/*
 * N2Commands is a lazily created singleton list of N2Command objects, built from the DBase N2Cmds
 * XML nodes. Each node supplies an ID and a Description. Commands can be looked up by
 * eProtocolCommand, numeric ID, string ID or description, and every lookup returns null on a miss.
 * N2Command translates its database ID two ways: the public ToEnum maps it onto eProtocolCommand,
 * and the interface ToEnum casts it to eN2ProtocolCommand. N2CmdExtendedInfo pairs a command with
 * a default flag and an optional list of device firmware types that limits where the command
 * applies.
 */
using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

using JALBERIO.Common.Items;

namespace JALBERIO.FX.Devices.Gateway
{
    public class N2Commands : IEnumerable<N2Command>
    {
        #region Public Fields

        /// <summary>
        /// These IDs are the cases N2Command.ToEnum switches on. IDs 1 and 3 both map to Override.
        /// </summary>
        public const int K_WRITE_CMD_ID               = 0;
        public const int K_OVERRIDE_CMD_ID            = 1;
        public const int K_READ_CMD_ID                = 2;
        public const int K_WRITE_AS_OVERRIDE_CMD_ID   = 3;

        #endregion Public Fields

        #region Private Fields

        private static N2Commands ms_oInstance;

        protected List<N2Command> m_oListN2Cmds = new List<N2Command>();

        #endregion Private Fields

        #region Private Constructors

        private N2Commands()
        {
            // Filled once, from the database, on the first GetInstance call.
            foreach (XmlNode oXmlNode in DBase.GetInstance().N2Cmds)
            {
                m_oListN2Cmds.Add(new N2Command(oXmlNode as XmlNode));
            }
        }

        #endregion Private Constructors

        #region Public Methods

        public static N2Commands GetInstance()
        {
            if (ms_oInstance == null) ms_oInstance = new N2Commands();
            return ms_oInstance;
        }
        
        /// <summary>
        /// Compares the enum's raw numeric value with each ID; no mapping through N2Command.ToEnum
        /// happens here. A match therefore depends on the eProtocolCommand numbering lining up with
        /// the database IDs. pSetDefaults calls this for Read and Write.
        /// </summary>
        public N2Command GetItem(eProtocolCommand eProtocolCmd)
        {
            foreach (N2Command oN2CmdCur in m_oListN2Cmds)
            {
                if (oN2CmdCur.ID == (int)eProtocolCmd)
                {
                    return oN2CmdCur;
                }
            }

            return null;
        }

        /// <summary>
        /// Unlike IOModes.GetItem, a miss returns null with no assertion.
        /// </summary>
        public N2Command GetItem(int nID)
        {
            foreach (N2Command oN2CmdCur in m_oListN2Cmds)
            {
                if (oN2CmdCur.ID == nID)
                {
                    return oN2CmdCur;
                }
            }

            return null;
        }

        public N2Command GetItem(string strID)
        {
            // int.Parse throws on text that is not a whole number.
            return GetItem(int.Parse(strID));
        }

        /// <summary>
        /// Case-insensitive through ToUpper on both sides; a null argument throws.
        /// </summary>
        public N2Command GetItemFromDex(string strDescription)
        {
            foreach (N2Command oN2CmdCur in m_oListN2Cmds)
            {
                if (oN2CmdCur.Description.ToUpper() == strDescription.ToUpper())
                {
                    return oN2CmdCur;
                }
            }

            return null;
        }
        #endregion Public Methods

        #region IEnumerable<N2Command> Members

        /// <summary>
        /// Enumerates every loaded command, ID 0 included, unlike IOModes, which drops IDs of 0 or
        /// less.
        /// </summary>
        public IEnumerator<N2Command> GetEnumerator()
        {
            return m_oListN2Cmds.GetEnumerator();
        }

        #endregion IEnumerable<N2Command> Members

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_oListN2Cmds.GetEnumerator();
        }
        #endregion IEnumerable Members
    }

    #region N2Command Class

    public class N2Command : JALBERIO.Common.Devices.Gateway.IN2ProtocolCommand
    {
        #region Protected Fields

        protected int    m_nID;
        protected string m_strDescription;

        #endregion Protected Fields

        #region Public Constructors

        /// <summary>
        /// Same XML requirements as IOMode: a missing attribute or a non-numeric ID throws.
        /// </summary>
        public N2Command(XmlNode oXmlNode)
        {  
            m_nID = int.Parse(oXmlNode.Attributes["ID"].Value);
            m_strDescription = oXmlNode.Attributes["Description"].Value;
        }

        #endregion Public Constructors

        #region Public Properties

        public int ID
        {
            get
            {
                return m_nID;
            }
        }

        public string Description
        {
            get
            {
                return m_strDescription;
            }
        }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Two IDs share the result Override, so the original ID cannot be recovered from it. An
        /// unknown ID trips the debug assertion and returns Undefined.
        /// </summary>
        public eProtocolCommand ToEnum()
        {
            eProtocolCommand eSupportedN2Cmd = eProtocolCommand.Undefined;

            switch (m_nID)
            {
                case N2Commands.K_WRITE_CMD_ID:
                    eSupportedN2Cmd = eProtocolCommand.Write;
                    break;

                case N2Commands.K_OVERRIDE_CMD_ID:
                case N2Commands.K_WRITE_AS_OVERRIDE_CMD_ID:
                    eSupportedN2Cmd = eProtocolCommand.Override;
                    break;

                case N2Commands.K_READ_CMD_ID:
                    eSupportedN2Cmd = eProtocolCommand.Read;
                    break;
            }   
            
            Debug.Assert(eSupportedN2Cmd != eProtocolCommand.Undefined, "N2Command.ToEnum() - Invalid Command ID");

            return eSupportedN2Cmd;
        }

        /// <summary>
        /// The database IDs are the eN2ProtocolCommand values.
        /// </summary>
        eN2ProtocolCommand JALBERIO.Common.Devices.Gateway.IN2ProtocolCommand.ToEnum()
        {
            // Because this is a direct cast, ID 3 keeps a value of its own here, while the public
            // ToEnum folds it into Override.
            return (eN2ProtocolCommand)m_nID;
        }

        public override string ToString()
        {
            return m_strDescription;
        }

        #endregion Public Methods
    }

    /// <summary>
    /// Pairs a command with a default flag and an optional firmware-type restriction.
    /// </summary>
    public class N2CmdExtendedInfo
    {
        #region Private Fields

        private N2Command m_oN2Cmd;
        private bool      m_bDefault;

        /// <summary>
        /// Null means the command is not restricted. The list is created only by
        /// AddDevFwTypeDipendency.
        /// </summary>
        private List<string> m_oListDevFwTypes;

        #endregion Private Fields

        #region Public Constructors

        public N2CmdExtendedInfo(N2Command oN2Cmd)
        {
            m_oN2Cmd = oN2Cmd;
        }

        #endregion Public Constructors

        #region Public Properties

        public bool IsDefault
        {
            get
            {
                return m_bDefault;
            }
            set
            {
                m_bDefault = value;
            }
        }

        public N2Command N2Cmd
        {
            get
            {
                return m_oN2Cmd;
            }
        }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// With no list, every firmware type is accepted, including null. Once a list exists, only
        /// exact, case-sensitive matches return true.
        /// </summary>
        public bool IsDevFwSupported(string strDevFwType)
        {
            if (m_oListDevFwTypes == null) return true;

            foreach (string sDevFwTypeCur in m_oListDevFwTypes)
            {
                if (sDevFwTypeCur == strDevFwType) return true;
            }

            return false;
        }

        /// <summary>
        /// The first call switches the command from supporting every type to supporting only the
        /// listed ones. Example: after adding "A", IsDevFwSupported("B") goes from true to false. A
        /// repeated type is not added twice.
        /// </summary>
        public void AddDevFwTypeDipendency(string strDevFwType)
        {
            if (m_oListDevFwTypes == null) m_oListDevFwTypes = new List<string>();

            if (!m_oListDevFwTypes.Contains(strDevFwType))
            {
                m_oListDevFwTypes.Add(strDevFwType);
            }
        }
        #endregion Public Methods
    }

    #endregion N2Command Class
}
