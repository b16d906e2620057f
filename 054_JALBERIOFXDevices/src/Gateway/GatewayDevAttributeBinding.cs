/*
 * Holds the settings of one binding of a gateway attribute: its direction (IN, OUT or ATT), a
 * selection flag, the N2 protocol command, the read or write mode, a default value for ATT
 * bindings, a reference text and a list of supported commands. The constructor parses the binding
 * type name and then fills type-specific defaults from the shared command and mode tables. Later
 * changes arrive through the setters; GatewayDevice copies them between clones and re-resolves
 * commands and modes by ID.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Devices.Gateway
{
    [Serializable]
    class GatewayDevAttributeBinding : IGatewayDevAttribBinding
    {
        eBindingType m_eBindType;

        bool m_bSelected;
        IN2ProtocolCommand m_oN2Cmd;
        IList<IN2ProtocolCommand> m_oListSupportedN2Cmds;
        IN2InOutMode m_oIOMode;
        IValue m_oDefaultValue;
        IGatewayDevAttribute m_oGwAttribute;

        string m_strReference;

        /// <summary>
        /// Enum.Parse is case-sensitive and throws ArgumentException unless strBindType names an
        /// eBindingType member, such as "IN", "OUT" or "ATT". The attribute is stored before
        /// pSetDefaults runs, because ATT defaults read its SNVTType.
        /// </summary>
        internal GatewayDevAttributeBinding(IGatewayDevAttribute oGwAttibute, string strBindType, bool bSelected)
        {
            m_oGwAttribute = oGwAttibute;
            m_bSelected = bSelected;
            m_eBindType = (eBindingType)Enum.Parse(typeof(eBindingType), strBindType);

            pSetDefaults();
        }

        /// <summary>
        /// IN gets write mode "1" and no command. OUT gets the NULL command and read mode "3". ATT
        /// gets the IGNORE command, write mode "0" and the default value of the type built from the
        /// attribute's SNVTType.
        /// </summary>
        private void pSetDefaults()
        {
            switch (m_eBindType)
            {
                case eBindingType.IN:
                    m_oIOMode = WriteModes.Instance["1"];
                    break;

                case eBindingType.OUT:
                    m_oN2Cmd = N2Commands.Instance[eN2ProtocolCommand.NULL];
                    m_oIOMode = ReadModes.Instance["3"];
                    break;

                case eBindingType.ATT:
                    m_oN2Cmd = N2Commands.Instance[eN2ProtocolCommand.IGNORE];
                    IType oIType = TypeBuilder.GetInstance().Build(m_oGwAttribute.SNVTType);
                    m_oDefaultValue = oIType.GetDefault();
                    m_oIOMode = WriteModes.Instance["0"];
                    break;
            }
        }

        #region IGatewayDevAttribBinding Members

        public IGatewayDevAttribute GwAttribute
        {
            get
            {
                return m_oGwAttribute;
            }
        }

        public bool Selected
        {
            get
            {
                return m_bSelected;
            }
            set
            {
                m_bSelected = value;
            }
        }

        public eBindingType BindingType
        {
            get
            {
                return m_eBindType;
            }
        }

        /// <summary>
        /// Only ATT bindings keep a value: other types read null and silently ignore assignments.
        /// </summary>
        public IValue Value
        {
            get
            {
                return (m_eBindType == eBindingType.ATT) ? m_oDefaultValue : null;
            }
            set
            {
                if (m_eBindType == eBindingType.ATT)
                {
                    m_oDefaultValue = value;
                }
            }
        }

        /// <summary>
        /// The setter rejects null through an assertion, although an IN binding starts with a null
        /// command.
        /// </summary>
        public IN2ProtocolCommand N2Cmd
        {
            get
            {
                return m_oN2Cmd;
            }
            set
            {
                Check.Assert(value != null, "GwAttributeBinding.setN2Cmd() - \"value\" parameter is null");
                m_oN2Cmd = value;
            }
        }

        public IN2InOutMode IOMode
        {
            get
            {
                return m_oIOMode;
            }
            set
            {
                Check.Assert(value != null, "GwAttributeBinding.setIOMode() - \"value\" parameter is null");
                m_oIOMode = value;
            }
        }

        public string Reference
        {
            get
            {
                return m_strReference;
            }
            set
            {
                m_strReference = value;
            }
        }

        /// <summary>
        /// The setter and SetSupportedN2Commands both store the caller's list reference as it is.
        /// </summary>
        public IList<IN2ProtocolCommand> SupportedN2Commands
        {
            get
            {
                return m_oListSupportedN2Cmds;
            }
            set
            {
                m_oListSupportedN2Cmds = value;
            }
        }

        internal void SetSupportedN2Commands(List<IN2ProtocolCommand> oListN2Cmds)
        {
            m_oListSupportedN2Cmds = oListN2Cmds;
        }


        #endregion

        /// <summary>
        /// Yields just the binding type name, such as "ATT".
        /// </summary>
        public override string ToString()
        {
            return m_eBindType.ToString() ;
        }

    }
}
