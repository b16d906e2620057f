/*
 * An application object flagged as a gateway object. It is built either from an input XML node
 * (the old objects being replaced) or from a user name and position (the new objects), and it
 * records the devices it references.
 */
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    class ConvGwObject : ConvAppObject
    {
        #region Private members
        private List<ConvGwDevice> m_oListLinkedDevices = new List<ConvGwDevice>();
        /// <summary>
        /// This stays -1 until it is set from the device model's object ID.
        /// </summary>
        private int m_nGwObjID = -1;
        #endregion

        #region Constructor
        internal ConvGwObject(ConvAppObjects oAppObjects, XmlNode oXmlNode) :
            base(oAppObjects, oXmlNode)
        {
            base.m_bIsGwObject = true;
        }

        internal ConvGwObject(ConvAppObjects oAppObjects, string strUserName, string strXpos, string strYpos) :
            base (oAppObjects, strUserName, strXpos, strYpos)
        {
            base.m_bIsGwObject = true;
        }
        #endregion

        #region Methods
        internal void AddDevice(ConvGwDevice oGwDevice)
        {
            m_oListLinkedDevices.Add(oGwDevice);
        }

        /// <summary>
        /// Returns the first linked device that has this user name, ignoring case, or null.
        /// </summary>
        internal ConvGwDevice GetDeviceFromUserName(string strUserName)
        {
            foreach (ConvGwDevice oGwDevice in m_oListLinkedDevices)
            {
                if (oGwDevice.HasUserName(strUserName))
                    return oGwDevice;
            }

            return null;
        }
        #endregion

        #region Properties
        internal int GwObjID
        {
            get { return m_nGwObjID; }
            set { m_nGwObjID = value; }
        }
        #endregion
    }
}
