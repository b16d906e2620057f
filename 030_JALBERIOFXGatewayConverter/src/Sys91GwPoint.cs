/*
 * Represents one point of a SYS91 gateway device, named by the UserName element of its XML node
 * and owning an attribute collection. The collection starts empty, and Sys91GwPoints.Build fills
 * it right after construction. The type ID and description are looked up in the DBase singleton
 * from the device subtype and the point's name on every access. The point counts as enabled when
 * any of its attributes is enabled.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System;
    using System.Xml;
    using JALBERIO.FX.Devices.Gateway;

    /// <summary>
    /// SYS91 Gateway Point.
    /// </summary>
    internal class Sys91GwPoint : IGwPoint
    {
        # region Data members

        private string m_strShortName = null;
        private IGwAttributes m_oAttributes = null;
        private GwDevice m_oGwDevice = null;

        // Constructor:
        // ===========
        internal Sys91GwPoint(XmlNode oXmlNode, GwDevice oGwDevice)
        {
            m_oGwDevice = oGwDevice;

            // The name is kept in its original case, and Key upper-cases it for lookups.
            m_strShortName = oXmlNode.SelectSingleNode("UserName").InnerText;
            string strObjectID = oXmlNode.SelectSingleNode("Sys91ObjectNum").InnerText;

            // Created empty. Attributes are added when the owner calls Attributes.Build.
            m_oAttributes = new Sys91GwAttributes(this);
        }

        # endregion

        # region Overriden Methods
        // ToString:
        // ========
        public override string ToString()
        {
            return m_strShortName;
        }

        # endregion

        #region IGwPoint Members

        // ID:
        // ==
        public string ID
        {
            get { return ""; }
        }

        // Name:
        // ====
        public string ShortName
        {
            get
            {
                return m_strShortName;
            }
        }

        // Attributes:
        // ==========
        public IGwAttributes Attributes
        {
            get 
            { 
                return m_oAttributes; 
            }
        }

        // Device:
        // ======
        public GwDevice Device
        {
            get
            {
                return m_oGwDevice;
            }
        }

        // TypeID:
        // ======
        public string TypeID
        {
            get
            {
                // Not cached: each read queries DBase again, so the result follows whatever the
                // database returns at that time.
                string strTypeID = DBase.GetInstance().GetSys91ModuleAddress(m_oGwDevice.SubType, m_strShortName);
                return strTypeID;
            }
        }

        // Key:
        // ===
        public string Key
        {
            get { return m_strShortName.ToUpper(); }
        }

        // Description:
        // ===========
        public string Description
        {
            get { 
                string strDescription = DBase.GetInstance().GetSys91ModuleDescription(m_oGwDevice.SubType, m_strShortName);
                return strDescription; 
            }
        }

        // Enabled:
        // =======
        public bool Enabled
        {
            get
            {
                // A point with no attributes, or with all of them disabled, reports false.
                foreach (IGwAttribute oGwAttr in Attributes)
                {
                    if (oGwAttr.Enabled == true)
                        return true;
                }
                return false;
            }
        }
        #endregion
    }
}
