/*
 * Represents one configured attribute of a gateway object, holding its comma-separated reference
 * together with the N2 command and in/out mode, taken either from a binding or looked up from
 * stored XML text. The reference is split once at construction into at most three parts, which the
 * IN2ObjectItem members expose as register, object and attribute numbers. Only the first
 * constructor keeps the binding itself, and that field is left out of serialization.
 */
using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.FX.Objects.Items;

namespace JALBERIO.FX.Objects.Gateway
{
    [Serializable]
    public class GatewayAttribute : JALBERIO.FX.Objects.Items.Attribute, IGwObjectItem, IN2ObjectItem
    {

        string m_strReference;
        /// <summary>
        /// Split of the reference with a limit of three, so any further comma stays inside the last
        /// part: "3,12,7,1" gives "3", "12" and "7,1".
        /// </summary>
        string[] m_arrN2reference;
        int m_nBitSet;


        private IN2ProtocolCommand m_oN2Cmd;
        private IN2InOutMode m_oIOMode;
        /// <summary>
        /// Not serialized, so after deserialization Binding returns null even for an attribute that
        /// was built from a binding.
        /// </summary>
        [NonSerialized]
        IGatewayDevAttribBinding m_oGwBinding;

        public GatewayAttribute(string strName, IType oType, IGatewayDevAttribBinding oBinding) :
            base(strName, true, eAttributeType.Configured, oType, null)
        {
            m_oGwBinding = oBinding;
            m_strReference = oBinding.Reference;
            m_arrN2reference = m_strReference.Split(new char[] { ',' }, 3);
            m_oN2Cmd = oBinding.N2Cmd;
            m_oIOMode = oBinding.IOMode;
        }

        /// <summary>
        /// Attribute of a binding of 055's gateway device model (GWPlugInManager, 088).
        /// </summary>
        public GatewayAttribute(string strName, IType oType, JALBERIO.FX.Devices.Gateway.GwAttributeBinding oBinding) :
            base(strName, true, eAttributeType.Configured, oType, null)
        {
            m_strReference = oBinding.Reference;
            m_arrN2reference = m_strReference.Split(new char[] { ',' }, 3);
            m_oN2Cmd = oBinding.N2Cmd;
            m_oIOMode = oBinding.IOMode;
        }

        /// <summary>
        /// Attribute of a gateway object rebuilt from its XML (GwObjectManager.Build): write mode 0,
        /// value parsed by its type.
        /// </summary>
        public GatewayAttribute(string strName, IType oType, string strReference, string strN2CmdID, string strValue) :
            base(strName, true, eAttributeType.Configured, oType, null)
        {
            m_strReference = strReference;
            m_arrN2reference = m_strReference.Split(new char[] { ',' }, 3);
            // Looks the command up by its ID text in the shared N2Commands instance, while the
            // mode on the next line is always item 0 of WriteModes.
            m_oN2Cmd = JALBERIO.FX.Devices.Gateway.N2Commands.GetInstance().GetItem(strN2CmdID);
            m_oIOMode = JALBERIO.FX.Devices.Gateway.WriteModes.GetInstance().GetItem(0);
            // The value text is parsed by the attribute's own type; only the current value is set
            // here, not the default value.
            Value = oType.CreateValue(strValue);
        }

        public string Reference
        {
            get
            {
                return m_strReference;
            }
        }

        public int BitSet
        {
            get { return m_nBitSet; }
            set { m_nBitSet = value; }
        }

        public IN2ProtocolCommand N2Cmd
        {
            get
            {
                return m_oN2Cmd;
            }
        }

        public IN2InOutMode IOMode
        {
            get
            {
                return m_oIOMode;
            }
        }


        #region IN2ObjectItem Members

        public eN2ProtocolCommand ProtocolCommand
        {
            get { return this.N2Cmd.ToEnum(); }
        }

        public eN2PollMode Mode
        {
            get { return eN2PollMode.Unknown; }
        }

        /// <summary>
        /// Index 2 needs at least two commas in the reference; with fewer parts the split array is
        /// shorter and this access throws IndexOutOfRangeException.
        /// </summary>
        public string AttNumber
        {
            get { return m_arrN2reference[2]; }
        }

        public string ObjNumber
        {
            get { return m_arrN2reference[1]; }
        }

        public string RegNumber
        {
            get { return m_arrN2reference[0]; }
        }

        public IGatewayDevAttribBinding Binding
        {
            get { return m_oGwBinding; }
        }
        #endregion
    }
}
