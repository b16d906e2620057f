/*
 * GatewayPoint holds one named point of a GatewayDevice: a name and short name, an item number and
 * region that may be set later, a PrnDirection that starts as eDirection.Undefined, a selection
 * flag, and an attribute collection. No constructor sets the attribute collection; it is attached
 * afterwards through the Attributes setter. The two selection queries walk that collection at
 * different depths. One reads the attributes' own Selected flags. The other reads the Selected
 * flags of each attribute's bindings. Both return false when the collection is missing, and the
 * binding query skips attributes whose Bindings is null. GatewayPointCollection is a plain
 * Collection of points with nothing added.
 */
using System.Collections.ObjectModel;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;

using JALBERIO.FX.Types;

namespace JALBERIO.FX.Devices.Gateway
{
    public class GatewayPoint
    {
        #region Private Fields

        /// <summary>
        /// Not initialised, so a new point starts unselected (false).
        /// </summary>
        private bool m_bSelected;

        private string    m_strName       = null;
        private string    m_strShortName  = null;
        /// <summary>
        /// Region and item number stay null unless the five-argument constructor or UpdatePoint
        /// sets them.
        /// </summary>
        private string    m_strRegionID   = null;
        private string    m_strItemNum    = null;

        private eDirection m_ePrnDirection;

        /// <summary>
        /// Null until the Attributes setter runs, so every method that reads it checks for null
        /// first.
        /// </summary>
        private GatewayDeviceAttributeCollection m_oAttributesCollection;
        private GatewayDevice                    m_oGatewayDevice;

        #endregion Private Fields

        #region Public Constructors

        /// <summary>
        /// Item number and region are left null here; UpdatePoint can fill them in later.
        /// </summary>
        public GatewayPoint(GatewayDevice oGwDevice, string strName, string strShortName)
        {
            m_ePrnDirection = eDirection.Undefined;

            m_oGatewayDevice = oGwDevice;
            m_strName = strName;
            m_strShortName = strShortName;
        }

        public GatewayPoint(GatewayDevice oGwDevice, string strName, string strShortName, string strItemNum, string strRegionID)
        {   
            m_ePrnDirection = eDirection.Undefined;

            m_oGatewayDevice = oGwDevice;
            m_strName = strName;
            m_strShortName = strShortName;
            m_strRegionID = strRegionID;
            m_strItemNum = strItemNum;
        }

        #endregion Public Constructors

        #region Public Properties

        public eDirection PrnDirection 
        {
            get
            {
                return m_ePrnDirection;
            }
            set
            {
                m_ePrnDirection = value;
            }
        }

        public GatewayDevice GwDevice
        {
            get
            {
                return m_oGatewayDevice;
            }
        }

        public string Name
        {
            get
            {
                return m_strName;
            }
        }

        public string ShortName
        {
            get
            {
                return m_strShortName;
            }
        }

        public string Region
        {
            get
            {
                return m_strRegionID;
            }
        }

        public string ItemNumber
        {
            get
            {
                return m_strItemNum;
            }
        }

        public bool Selected
        {
            get
            {
                return m_bSelected;
            }
            set
            {
                m_bSelected = value;
            }
        }
        
        public GatewayDeviceAttributeCollection Attributes
        {
            get
            {
                return m_oAttributesCollection;
            }
            set
            {
                m_oAttributesCollection = value;
            }
        }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// The item number is always overwritten, even with null. The region is replaced only when
        /// the new value is not null. Example: Region "A" followed by UpdatePoint("5", null) gives
        /// ItemNumber "5" and Region still "A".
        /// </summary>
        public void UpdatePoint(string strItemNumber, string strRegion)
        {
            m_strItemNum = strItemNumber;

            if (strRegion != null)
            {
                m_strRegionID = strRegion;
            }
        }

        /// <summary>
        /// Returns true at the first selected binding found under any attribute. The attribute's
        /// own Selected flag is not consulted here, so an unselected attribute with a selected
        /// binding still yields true.
        /// </summary>
        public bool IsSomeBindingOfSomeAttributeSelected()
        {
            if (m_oAttributesCollection == null) return false;

            foreach (GatewayDeviceAttribute oAttribute in m_oAttributesCollection)
            {
                if (oAttribute.Bindings == null) continue;

                foreach (GwAttributeBinding oAttributeBinding in oAttribute.Bindings)
                {
                    if (oAttributeBinding.Selected) return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Looks only at the attributes' own flags; selected bindings under unselected attributes
        /// do not count.
        /// </summary>
        public bool IsSomeAttributeSelected()
        {
            if (m_oAttributesCollection == null) return false;

            foreach (GatewayDeviceAttribute oAttribute in m_oAttributesCollection)
            {
                if (oAttribute.Selected) return true;
            }

            return false;
        }
        
        #endregion Public Methods
    }

    public class GatewayPointCollection : Collection<GatewayPoint>
    {
        #region Public Constructors

        public GatewayPointCollection()
        {
        }

        #endregion Public Constructors
    }
}
