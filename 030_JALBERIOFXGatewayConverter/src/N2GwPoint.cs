/*
 * Describes one point of an N2Open gateway device and implements IGwPoint over fixed values from
 * the constructor. It owns an attribute collection that holds a reference back to the point. Key
 * is the short name in upper case, and Description and ToString return the short name as given.
 * TypeID returns the region identifier passed in.
 */
using System;
using System.Windows.Controls;
using System.Windows;
using JALBERIO.FX.UI.Gateway;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.GatewayConverter
{
    class N2GwPoint : IGwPoint
    {
        private GwDevice m_oGwDevice = null;
        private String m_strShortName = null;
        private String m_strRegionID = null;
        private IGwAttributes m_oAttributes = null;
        private String m_strPointID = null;

        internal N2GwPoint(GwDevice oGwDevice, String strShortName, String strRegionID, String strPointID)
        {
            m_oGwDevice = oGwDevice;
            m_strShortName = strShortName;
            m_strRegionID = strRegionID;
            m_strPointID = strPointID;
            // The collection is created here, so Attributes is never null, though it may be empty.
            m_oAttributes = new N2GwAttributes(this);
        }

        public override String ToString()
        {
            return m_strShortName;
        }

        // IGwPoint implementation
        public string ID
        {
            get { return m_strPointID; }
        }

        public string ShortName
        {
            get { return m_strShortName; }
        }

        public string TypeID
        {
            get { return m_strRegionID; }
        }

        public IGwAttributes Attributes
        {
            get { return m_oAttributes; }
        }

        public GwDevice Device
        {
            get
            {
                return m_oGwDevice;
            }
        }

        public string Key
        {
            get { return m_strShortName.ToUpper(); }
        }

        public string Description
        {
            get
            {
                return m_strShortName;
            }
        }

        /// <summary>
        /// True when at least one attribute is enabled; a point with no attributes is disabled.
        /// </summary>
        public bool Enabled
        {
            get
            {
                foreach (IGwAttribute oGwAttribute in Attributes)
                {
                    if (oGwAttribute.Enabled)
                        return true;
                }
                return false;
            }
        }
    }
}
