namespace JALBERIO.FX.Devices.Gateway
{
    /// <summary>
    /// Class Name - GatewayDevice.cs
    /// Purpose - This class will create an instance of the device the user has selected.
    /// </summary>
    public class GatewayDevice
    {
        private DeviceTypes m_eDevType; 
        /// <summary>
        /// Address starts empty rather than null, so Address.ToString() in the save methods does
        /// not throw unless null is later assigned.
        /// </summary>
        private string m_strAddress = "";
        /// <summary>
        /// Points is never set by the constructor; it must be assigned before saving, since both
        /// save methods enumerate it.
        /// </summary>
        private GatewayPointCollection m_oGwPointsCollection;
        private string m_strDeviceName;
        private string m_strDevSubType;
        private string m_strDevKey;

        
        /// <summary>
        /// GatewayDevice constructor
        /// </summary>
        /// <param name="eDeviceType">DeviceTypes</param>
        /// <param name="strDevKey">string</param>
        /// <param name="strName">string</param>
        public GatewayDevice(DeviceTypes eDeviceType,string strDevKey,string strName)
        {
            m_eDevType = eDeviceType;
            m_strDevKey=strDevKey;
            m_strDeviceName=strName;
        }

        //********************Public Properites ***********************
        /// <summary>
        /// This property is used to access a gateway device name
        /// </summary>
        public string DeviceName
        {
			get { return m_strDeviceName; }
			set { m_strDeviceName = value; }
		}

        /// <summary>
        /// This property holds all the  points for this gateway device.
        /// </summary>
        public GatewayPointCollection Points
        {
            get { return m_oGwPointsCollection; }
            set { m_oGwPointsCollection = value; }
        }

        /// <summary>
        /// This property holds the device type
        /// </summary>
        public DeviceTypes DeviceTypeEnum
        {
            // The device type is fixed at construction; it decides which save rules apply, such as
            // the Sys91 filtering in GatewayDeviceManager.
            get{ return m_eDevType; }
        }

        /// <summary>
        /// This property holds the device subtype. This will typically hold NET, or MS
        /// </summary>
        public string DevSubType
        {
            get { return m_strDevSubType; }
            set { m_strDevSubType = value; }
        }

        /// <summary>
        /// This property hold the gateway device address.
        /// </summary>
        public string Address
        {
            get { return m_strAddress ; }
            set { m_strAddress = value; }
        }
        /// <summary>
        /// This property will hold the device key. This will be used to load the btgip in the future. it has 
        /// network name, address, protocol etc.
        /// </summary>
        public string Key
        {
            get { return m_strDevKey; }
            set { m_strDevKey = value; }
        }

    }
}
