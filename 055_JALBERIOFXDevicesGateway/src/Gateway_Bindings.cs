/*
 * GwAttributeBinding links a GatewayDeviceAttribute to one of three binding kinds, given as the
 * strings "IN", "OUT" or "ATT". At construction it fills in defaults for that kind: an N2 command
 * from the N2Commands singleton, an I/O mode from the ReadModes or WriteModes singleton, and, for
 * attribute bindings, a default value built from the attribute's SNVT type. The type is built
 * using the SNVT file that a DBConnections object, made from the given XML database path, points
 * to. After construction a caller can replace the command, mode, value and reference, and attach a
 * list of supported commands. GwAttributeBindingCollection adds a lookup of the first binding of a
 * given kind.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;

using JALBERIO.FX.Types;

namespace JALBERIO.FX.Devices.Gateway
{
    #region GwAttributeBinding Class

    public class GwAttributeBinding
    {
        #region Private Fields

        /// <summary>
        /// The constructor parses these strings and BindTypeID produces them, so a binding's kind
        /// converts to and from its string form.
        /// </summary>
        public const string K_BIND_IN   = "IN";
        public const string K_BIND_OUT  = "OUT";
        public const string K_BIND_ATT  = "ATT";

        private BindingTypes m_eBindType;

        private bool m_bSelected;

        /// <summary>
        /// Null until SetSupportedN2Commands is called. SupportedN2Commands may then return null
        /// while NumberOfSupportedN2Commands reports 0.
        /// </summary>
        private List<N2Command> m_oListSupportedN2Cmds = null;

        private N2Command m_oN2Cmd;
        private IOMode    m_oIOMode;
        /// <summary>
        /// Used only by Attribute bindings; the Value property hides it for the other kinds.
        /// </summary>
        private IValue    m_oDefaultValue = null;

        /// <summary>
        /// Each binding builds its own instance from the path it is given; it is read only in
        /// pSetDefaults, for the SNVT file.
        /// </summary>
        private DBConnections m_oDbConns;

        private GatewayDeviceAttribute m_oGwAttribute;
        
        private string m_strReference;

        #endregion Private Fields

        #region Public Constructors

        /// <summary>
        /// The attribute and the DB connections are assigned before the switch, because
        /// pSetDefaults reads both of them. An unrecognised kind string only trips a debug
        /// assertion. Construction then goes on with m_eBindType at its enum default.
        /// </summary>
        public GwAttributeBinding(GatewayDeviceAttribute oGwAttibute, string strBindType, bool bSelected, string strXmlDbPath)
        {
            m_oGwAttribute = oGwAttibute;
            m_oDbConns = new DBConnections(strXmlDbPath);
            m_bSelected = bSelected;

            switch (strBindType)
            {
                case K_BIND_IN:
                    m_eBindType = BindingTypes.Input;
                    break;
                case K_BIND_OUT:
                    m_eBindType = BindingTypes.Output;
                    break;
                case K_BIND_ATT:
                    m_eBindType = BindingTypes.Attribute;
                    break;                
                default:
                    Debug.Assert(false, "GwAttributeBinding.CTOR() - Invalid parameter \"" + strBindType + "\"");
                    break;
            }

            pSetDefaults();
        }

        #endregion Public Constructors

        #region Private Methods

        /// <summary>
        /// Input bindings get the on-value-change write mode and no N2 command, so N2Cmd stays
        /// null. Output bindings get the Read command and the fast-poll read mode. Attribute
        /// bindings get the Write command, the on-init write mode and a type-derived default value.
        /// </summary>
        private void pSetDefaults()
        {
            switch (m_eBindType)
            {
                case BindingTypes.Input:
                    m_oIOMode = WriteModes.GetInstance().GetItem(WriteModes.K_ON_VALUE_CHANGE);
                    break;
                case BindingTypes.Output:
                    m_oN2Cmd = N2Commands.GetInstance().GetItem(eProtocolCommand.Read);
                    m_oIOMode = ReadModes.GetInstance().GetItem(ReadModes.K_FAST_POLL);
                    break;
                case BindingTypes.Attribute:
                    m_oN2Cmd = N2Commands.GetInstance().GetItem(eProtocolCommand.Write);
                    // Needs a non-null attribute whose SNVTType has already been set; the type
                    // name is passed through unchanged to the builder.
                    IType oTypeTmp = TypeBuilderEx.GetInstance(m_oDbConns.SNVTFile).Build(m_oGwAttribute.SNVTType);
                    m_oDefaultValue = oTypeTmp.GetDefault();
                    m_oIOMode = WriteModes.GetInstance().GetItem(WriteModes.K_ON_INIT);
                    break;
            }
        }

        #endregion Private Methods

        #region Public Properties
                
        public GatewayDeviceAttribute GwAttribute
        {
            get
            {
                return m_oGwAttribute;
            }
        }

        /// <summary>
        /// Converts the kind back to "IN", "OUT" or "ATT"; any other enum value gives null.
        /// </summary>
        public string BindTypeID
        {
            get
            {
                string strBindTypeID = null;

                switch (m_eBindType)
                {
                    case BindingTypes.Input:
                        strBindTypeID   = K_BIND_IN;
                        break;
                    case BindingTypes.Output:
                        strBindTypeID   = K_BIND_OUT;
                        break;
                    case BindingTypes.Attribute:
                        strBindTypeID   = K_BIND_ATT;
                        break;
                }

                return strBindTypeID;
            }
        }

        public BindingTypes BindTypeEnum
        {
            get
            {
                return m_eBindType;
            }
        }

        public N2Command N2Cmd
        {
            get
            {
                return m_oN2Cmd;
            }
            set
            {
                // The assertion works only in debug builds; in release builds a null is stored as
                // given.
                Debug.Assert(value != null, "GwAttributeBinding.setN2Cmd() - \"value\" parameter is null");
                m_oN2Cmd = value;
            }
        }

        public IEnumerable<N2Command> SupportedN2Commands
        {
            get
            {
                return m_oListSupportedN2Cmds;
            }
        }

        /// <summary>
        /// Treats a list that was never set as empty rather than returning null.
        /// </summary>
        public int NumberOfSupportedN2Commands
        {
            get
            {
                if (m_oListSupportedN2Cmds == null) return 0;
                    
                return m_oListSupportedN2Cmds.Count;
            }
        }

        public IOMode IOMode
        {
            get
            {
                return m_oIOMode;
            }
            set
            {
                Debug.Assert(value != null, "GwAttributeBinding.setIOMode() - \"value\" parameter is null");
                
                m_oIOMode = value;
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

        /// <summary>
        /// Only Attribute bindings carry a value. Other kinds always read null, and writes to them
        /// are silently ignored.
        /// </summary>
        public IValue Value
        {
            get
            {
                if (m_eBindType == BindingTypes.Attribute)
                    return m_oDefaultValue;
                else
                    return null;
            }
            set
            {
                if (m_eBindType == BindingTypes.Attribute) m_oDefaultValue = value;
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

        #endregion Public Properties

        #region Public Methods
        
        /// <summary>
        /// Stores the caller's list reference as given, so later changes the caller makes to that
        /// list appear here.
        /// </summary>
        public void SetSupportedN2Commands(List<N2Command> oListN2Cmds)
        {
            m_oListSupportedN2Cmds = oListN2Cmds;
        }
        
        #endregion Public Methods
    }

    #endregion GwAttributeBinding Class

    #region GwAttributeBindingCollection Class

    public class GwAttributeBindingCollection : Collection<GwAttributeBinding>
    {
        #region Public Constructors

        public GwAttributeBindingCollection(IList<GwAttributeBinding> list)
            : base(list)
        {
        }

        public GwAttributeBindingCollection()
        {
        }

        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// Linear scan that returns the first binding of the requested kind, or null if none has
        /// that kind. Any later bindings of the same kind are never reached.
        /// </summary>
        public GwAttributeBinding GetItem(BindingTypes eBindingType)
        {
            foreach (GwAttributeBinding oBindingCur in this)
            {
                if (eBindingType == oBindingCur.BindTypeEnum)
                {
                    return oBindingCur;
                }
            }

            return null;
        }

       #endregion Public Methods
    }

    #endregion GwAttributeBindingCollection Class
}
