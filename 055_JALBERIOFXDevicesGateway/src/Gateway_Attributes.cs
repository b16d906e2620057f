/*
 * GatewayDeviceAttribute describes one attribute of a GatewayPoint and keeps a back reference to
 * that point. The constructor takes only the point, the description and the short name. The SNVT
 * type and compatible list, attribute number, gateway object ID, bit set, COS-reading flag,
 * selection flag and bindings are all filled in later through setters. IsSomeBindingSelected
 * repeats GatewayPoint's selection checks one level down. GatewayDeviceAttributeCollection either
 * starts empty or wraps a list the caller supplies.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace JALBERIO.FX.Devices.Gateway
{
    public class GatewayDeviceAttribute
    {
        #region Private Fields

        private string m_strDescription = null;
        private string m_strShortName = null;
        /// <summary>
        /// GwAttributeBinding reads this when an "ATT" binding is constructed, to build the
        /// binding's default value. It must therefore be set before such bindings are created.
        /// </summary>
        private string m_strSNVTType = null;
        private string m_strSNVTCompatibleList = null;
        private string m_strAttributeNumber;


        /// <summary>
        /// Only explicit initialisation: the flag starts false, the object ID 0, and the bit set 0
        /// through the language default.
        /// </summary>
        private bool m_bIsCosReadingSupported = false;

        private int m_nGatewayObjectID = 0;

        private short m_nBitSet;

        /// <summary>
        /// Null until the Bindings setter runs; IsSomeBindingSelected treats null as having no
        /// selected binding.
        /// </summary>
        private GwAttributeBindingCollection m_oBindingsCollection;
        private GatewayPoint                 m_oGwPoint;

        /// <summary>
        /// Independent of the bindings' own Selected flags; neither one updates the other.
        /// </summary>
        private bool m_bSelected;

        #endregion Private Fields

        #region Public Constructors

        /// <summary>
        /// The SNVT fields, attribute number and bindings remain null here, so any binding that
        /// needs SNVTType must wait until after this and the setter.
        /// </summary>
        public GatewayDeviceAttribute(GatewayPoint oGwPoint, string Description, string shortname)
        {
            m_oGwPoint = oGwPoint;
            m_strDescription = Description;
            m_strShortName = shortname;
        }

        #endregion Public Constructors

        #region Public Properties

        public GatewayPoint GwPoint
        {
            get
            {
                return m_oGwPoint;
            }
        }

        public string Description
        {
            get
            {
                return m_strDescription;
            }
        }

        public string ShortName
        {
            get
            {
                return m_strShortName;
            }
        }

        public string SNVTType
        {
            get
            {
                return m_strSNVTType;
            }
            set
            {
                m_strSNVTType = value;
            }
        }

        public bool IsCosReadingSupported
        {
            get
            {
                return m_bIsCosReadingSupported;
            }
            set
            {
                m_bIsCosReadingSupported = value;
            }
        }

        public string SNVTCompatibleList
        {
            get
            {
                return m_strSNVTCompatibleList;
            }
            set
            {
                m_strSNVTCompatibleList = value;
            }
        }

        public GwAttributeBindingCollection Bindings
        {
            get
            {
                return m_oBindingsCollection;
            }
            set
            {
                m_oBindingsCollection = value;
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

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Returns true at the first selected binding. It returns false on a null or empty
        /// collection.
        /// </summary>
        public bool IsSomeBindingSelected()
        {
            if (m_oBindingsCollection == null) return false;

            foreach (GwAttributeBinding oBinding in m_oBindingsCollection)
            {
                if (oBinding.Selected) return true;
            }

            return false;
        }

        public string AttributeNumber
        {
            get
            {
                return m_strAttributeNumber;
            }
            set
            {
                m_strAttributeNumber = value;
            }
        }

        public int GatewayObjectID
        {
            get { return m_nGatewayObjectID; }
            set { m_nGatewayObjectID = value; }
        }

        public short BitSet
        {
            get { return m_nBitSet; }
            set { m_nBitSet = value; }
        }

        /// <summary>
        /// Returns the description, not the short name, whenever the attribute is turned into a
        /// string.
        /// </summary>
        public override string ToString()
        {
            return m_strDescription;
        }

        /// <summary>
        /// Replaces only the short name; the description and ToString output are unchanged.
        /// </summary>
        public void Update(string strAttributeName)
        {
            m_strShortName = strAttributeName;
        }

        #endregion Public Methods
    }

    public class GatewayDeviceAttributeCollection : Collection<GatewayDeviceAttribute>
    {
        /// <summary>
        /// Collection&lt;T&gt; wraps the given list rather than copying it, so changes made through
        /// either one are visible in both.
        /// </summary>
        public GatewayDeviceAttributeCollection(IList<GatewayDeviceAttribute> oListAttributes)
            : base(oListAttributes)
        {
        }

        public GatewayDeviceAttributeCollection()
        {
        }
    }
}
