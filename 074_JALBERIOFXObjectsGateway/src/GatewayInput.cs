/*
 * Represents one gateway input point with a protocol reference of the form "regnr,objnr,attnr", an
 * N2 command and an IO mode, where the command and mode are looked up by ID. GwObjectManager
 * creates these from stored XML through the ID-based constructor, or from a selected attribute
 * binding. It later writes their reference, command, mode and bit set back out. Setting
 * LinkReference also copies the link bytes into FWInfo.Raw.
 */
using JALBERIO.Common.Items;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.Objects.Gateway
{
    public class GatewayInput : Input, IN2ObjectItem
    {
        private string m_strReference;
        private N2Command m_oN2Cmd;
        private IOMode   m_oIOMode;
        private string m_strLinkRef;
        /// <summary>
        /// Stays null when the reference is empty or no binding is given, so the number properties
        /// below can only be read once a reference has been set.
        /// </summary>
        private string[] m_arrN2Reference; //"regnr,objnr,attnr"
        private short  m_nBitSet;
        private bool m_bIsConnected;


        /// <summary>
        /// Constructor para crear inputs de un extension
        /// </summary>
        public GatewayInput(string strName, string strReference, 
                            string strN2CmdID, string strIOModeID, bool bIsConnected) :

                            // Constructor de base
                            base(strName, true, "", false, new FWInfo(eFWDBType.O_GATEWAY_in_type,3, 0), false)
        {
            // An empty command or mode ID leaves that field null; GetGatewayObjectsXmlStream then
            // omits the matching node, but ProtocolCommand and Mode need both set.
            if (strN2CmdID != "")
                m_oN2Cmd =  N2Commands.GetInstance().GetItem(strN2CmdID);

            if (strIOModeID != "")
                m_oIOMode = WriteModes.GetInstance().GetItem(strIOModeID);

            if (strReference != "")
            {
                m_strReference = strReference;
                m_arrN2Reference = m_strReference.Split(new char[] {','},3);
            }

            m_bIsConnected = bIsConnected;

        }

        public GatewayInput(string strName, string strSNVTCompatibilityList, GwAttributeBinding oBinding) :
                            base(strName, true, strSNVTCompatibilityList, false, new FWInfo(eFWDBType.O_GATEWAY_in_type, 3, 0), false)
        {
            // A null binding, as used for the fixed Address and Disable inputs, leaves reference,
            // command and mode unset while the input still counts as connected.
            if (oBinding != null)
            {
                m_oN2Cmd = oBinding.N2Cmd;
                m_oIOMode = oBinding.IOMode;
                m_strReference = oBinding.Reference;
                m_arrN2Reference = m_strReference.Split(new char[] {','},3);
            }

            m_bIsConnected = true;
        }

        public string Reference
        {
            get
            {
                return m_strReference;
            }
        }

        public string LinkReference
        {
            get
            {
                return m_strLinkRef;
            }
            set
            {
                m_strLinkRef = value;
                // The hex string is converted to bytes, which overwrite FWInfo.Raw from index 0,
                // so the raw record reflects the link reference.
                JALBERIO.FX.ExportManager.HexToByte(value).CopyTo(FWInfo.Raw, 0);
            }
        }

        public short BitSet
        {
            get
            {
                return m_nBitSet;
            }
            set
            {
                m_nBitSet = value;
            }
        }

        public IOMode IOMode
        { 
            get
            {
                return m_oIOMode;
            }
        }

        public N2Command N2Cmd
        {
            get
            {
                return m_oN2Cmd;
            }
        }

        public bool IsConnected
        {
            get
            {
                return m_bIsConnected;
            }
        }

        public eProtocolCommand ProtocolCommand
        {
            get
            {
                return m_oN2Cmd.ToEnum();
            }
        }

        public eMode Mode
        {
            get
            {
                return m_oIOMode.ToEnum();
            }
        }

        /// <summary>
        /// The three number properties read the split reference by position: "12,3,45" gives
        /// RegNumber "12", ObjNumber "3" and AttNumber "45". Split is capped at 3, so "12,3,45,6"
        /// gives AttNumber "45,6".
        /// </summary>
        public string AttNumber
        {
            get{return m_arrN2Reference[2];}
        }

        public string ObjNumber
        {
            get{return m_arrN2Reference[1];}
        }

        public string RegNumber
        {
            get{return m_arrN2Reference[0];}
        }
    }

    public class GatewayInputCollection : System.Collections.ObjectModel.Collection<GatewayInput>
    {}
}
