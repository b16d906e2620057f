using System.Collections.Generic;

namespace JALBERIO.FX.Devices.Iom
{
    /// <summary>
    /// An I/O module on the controller's bus: its model and firmware, the name and N2 address the
    /// user gave it, its channels grouped by kind (Objects), the objects of the application
    /// running on its channels (InternalObjects) and the application's IOM objects linked to it
    /// (LinkedObjects).
    /// </summary>
    public class IomDevice
    {
        private string m_strKey;
        private string m_strName;
        private string m_strModelName;
        private string m_strFwVersion;
        private string m_strApplicationId;
        private int m_nAddress;
        private List<IomObjects> m_oObjects = new List<IomObjects>();
        private List<IomPoint> m_oInternalObjects = new List<IomPoint>();
        private List<IomPointAttribute> m_oLinkedObjects = new List<IomPointAttribute>();

        public IomDevice(string strKey, string strName, string strModelName, string strFwVersion, string strApplicationId, int nAddress)
        {
            m_strKey = strKey;
            m_strName = strName;
            m_strModelName = strModelName;
            m_strFwVersion = strFwVersion;
            m_strApplicationId = strApplicationId;
            m_nAddress = nAddress;
        }

        public string Key
        {
            get { return m_strKey; }
        }

        public string Name
        {
            get { return m_strName; }
            set { m_strName = value; }
        }

        public string ModelName
        {
            get { return m_strModelName; }
        }

        public string FwVersion
        {
            get { return m_strFwVersion; }
        }

        public string ApplicationId
        {
            get { return m_strApplicationId; }
        }

        public int Address
        {
            get { return m_nAddress; }
            set { m_nAddress = value; }
        }

        public List<IomObjects> Objects
        {
            get { return m_oObjects; }
        }

        public List<IomPoint> InternalObjects
        {
            get { return m_oInternalObjects; }
        }

        public List<IomPointAttribute> LinkedObjects
        {
            get { return m_oLinkedObjects; }
        }
    }
}
