/*
 * Represents one gateway output point, a value read from the device and exposed with a given SNVT
 * type. Its protocol reference is split into register, object and attribute numbers, as in
 * GatewayInput. Unlike an input, the N2 command is always the read-multiple command, and the IO
 * mode comes from the read modes rather than the write modes.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.Objects.Gateway
{
    public class GatewayOutput : Output, IN2ObjectItem
    {
        private string    m_strReference;
        private N2Command m_oN2Cmd;
        private IOMode    m_oIOMode;
        private string[]  m_arrN2Reference; //"regnr,objnr,attnr"
        private short     m_nBitSet;

        /// <summary>
        /// Constructor para crear outputs de un extension
        /// </summary>
        public GatewayOutput(string strName, Type oSnvtType, string strReference,
                            string strIOMode) :
                
                            //Constructor de base
                            base(strName, oSnvtType, true)
        {
            
            // The reference must not be null, since it is split right away.
            m_strReference = strReference;
            
            // The mode ID is looked up among the read modes; GetGatewayObjectsXmlStream later
            // writes IOMode.ID directly, so the ID should resolve to a mode.
            m_oIOMode = ReadModes.GetInstance().GetItem(strIOMode);

            // Split is capped at 3, so "12,3,45" yields "12", "3" and "45", and any further commas
            // stay in the third part.
            m_arrN2Reference = m_strReference.Split(new char[] {','},3);

            m_oN2Cmd = N2Commands.GetInstance().GetItem(eProtocolCommand.READ_MULTIPLE);
        }

        /// <summary>
        /// The binding is required: its reference and IO mode are read directly.
        /// </summary>
        public GatewayOutput(string strName, Type oSnvtType, GwAttributeBinding oBinding):
                            base(strName, oSnvtType, true)
        {

            m_strReference =  oBinding.Reference;
            
            m_oIOMode = oBinding.IOMode;

            m_arrN2Reference = m_strReference.Split(new char[] {','},3);

            m_oN2Cmd = N2Commands.GetInstance().GetItem(eProtocolCommand.READ_MULTIPLE);

        }

        public string Reference
        {
            get
            {
                return m_strReference;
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
        
        public N2Command N2Cmd
        {
            get
            {
                return m_oN2Cmd;
            }
        }

        public IOMode IOMode
        { 
            get
            {
                return m_oIOMode;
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
        /// Reads the third part; like ObjNumber and RegNumber, it needs a reference with at least
        /// three parts.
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

    public class GatewayOutputCollection:System.Collections.ObjectModel.Collection<GatewayOutput>
    {}
}
