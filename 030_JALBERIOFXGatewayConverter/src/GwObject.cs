/*
 * An application object flagged as a gateway. It also keeps the gateway devices linked to it and
 * an identifier that stays -1 until assigned. Devices are found by user name, taking the first
 * linked device that reports that name.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System.Collections.Generic;
    using System.Xml;

    internal class GwObject : AppObject
    {
        # region Data members
        private List<GwDevice> m_oListLinkedDevices = new List<GwDevice>();
        private int m_nGwObjID = -1;

        // Constructor:
        // ===========
        internal GwObject(AppObjects oAppObjects, XmlNode oXmlNode) : 
            base(oAppObjects, oXmlNode)
        {
            // Marks the object as a gateway so that ToBeRemoved may be set on it.
            m_bIsGwObject = true;
        }

        internal GwObject(AppObjects oAppObjects, string strUserName, string strXpos, string strYpos) : 
            base(oAppObjects, strUserName, strXpos, strYpos)
        {
            m_bIsGwObject = true;
        }

        # endregion

        # region Methods

        // AddDevice:
        // =========
        internal void AddDevice(GwDevice oGwDevice)
        {
            m_oListLinkedDevices.Add(oGwDevice);
        }

        // GetDevice:
        // =========
        internal GwDevice GetDeviceFromUserName(string strUserName)
        {
            // Devices are searched in the order they were added, and null is returned when none
            // matches.
            foreach (GwDevice oGwDevice in m_oListLinkedDevices)
            {
                if (oGwDevice.HasUserName(strUserName))
                {
                    return oGwDevice;
                }
            }
            return null;
        }
        # endregion
        
        # region Properties

        // GwObjID:
        // =======
        internal int	GwObjID				{           	get { return m_nGwObjID;            }           	set { m_nGwObjID = value;   }}

        # endregion
    }
}
