/*
 * Describes one gateway extension object: the device type, subtype, key and address it belongs to,
 * its number within a device, and the input, output and attribute limits. GwObjectSimulator
 * enforces those limits when GwObjectManager packs bindings into objects. The numbered constructor
 * is used when packing and reads the limits from the gateway DBase. The address constructor is
 * used when an object is rebuilt from XML.
 */
using JALBERIO.FX;
using System.Drawing;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Objects.Gateway
{
    public class GatewayObject : NativeObject
    {
        private const string SWID	= "O_gateway_id";
        private const string GWINFO_FILE = "GatewayInfo.xml";
        private const string GWCONFIG_NODE = "GatewayInfo/GatewayConfig";

        private int m_nInputLimit;
        private int m_nAttributeLimit;
        private int m_nOutputLimit;
        private string m_strDeviceType;
        private string m_strDeviceSubType;

        private int    m_nGwObjNumber;
        private string m_strDeviceKey;
        private string m_strAddress;

        /// <summary>
        /// The visible name is the device name with the object number appended, e.g. "Pump" and 2
        /// give "Pump2".
        /// </summary>
        public GatewayObject(string strDeviceType, string strName, int nObjNumber):
                            base(strName + nObjNumber.ToString(), "", (Icon) null, SWID, "Extension Modules", new FWDimension(0, 0, 0, 8),(short)1302)
        {
            m_strDeviceType = strDeviceType;
            m_nGwObjNumber  = nObjNumber;
            // The limits are read once from the DBase singleton and stored as plain ints, so later
            // changes there do not reach an existing object.
            m_nInputLimit   = JALBERIO.FX.Devices.Gateway.DBase.GetInstance().InputLimit;
            m_nOutputLimit  = JALBERIO.FX.Devices.Gateway.DBase.GetInstance().OutputLimit;
            m_nAttributeLimit = JALBERIO.FX.Devices.Gateway.DBase.GetInstance().AttributeLimit;
        }

        /// <summary>
        /// Leaves the name empty, the object number 0 and all three limits 0, so a simulator built
        /// from this object would refuse every addition.
        /// </summary>
        public GatewayObject(string strDeviceType, string strAddress):
                            base("", "", (Icon) null, SWID, "Extension Modules" , new FWDimension(0, 0, 0, 8),(short)1302)
        {
            m_strDeviceType = strDeviceType;
            m_strAddress    = strAddress;
        }

        //Properties
        public string DeviceKey
        {
            get
            {
                return m_strDeviceKey;
            } 
            set
            {
                m_strDeviceKey = value;
            }                
        }

        public string DevType
        {
            get
            {
                return m_strDeviceType;
            }                
        }
        
        /// <summary>
        /// Set by GwObjectManager after construction from the device's subtype; neither constructor
        /// receives it.
        /// </summary>
        public string DevSubType
        {
            get
            {
                return m_strDeviceSubType;
            } 
            set
            {
                m_strDeviceSubType = value;
            }                
        }

        public int GwObjectNumber
        {
            get
            {
                return m_nGwObjNumber;
            }
        }

        public int InputLimit
        {
            get
            {
                return m_nInputLimit;
            }
        }

        public int OutputLimit
        {
            get
            {
                return m_nOutputLimit;
            }
        }

        public int AttributeLimit
        {
            get
            {
                return m_nAttributeLimit;
            }
        }

        public string DeviceAddress
        {
            get
            {
                return m_strAddress;
            }
        }
    }
    
    public class GatewayObjectCollection : System.Collections.ObjectModel.Collection<GatewayObject>
    {}        
}
