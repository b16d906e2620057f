/*
 * Network items form a tree: each has a parent, a list of children created on demand, identifying
 * attributes and an address that AddressManager checks. CreateInstance reads the Type attribute of
 * a NetItem XML node and builds a GatewayNetworkItem, an IomNetworkItem or a plain base item.
 * Serialize writes one item, without its children, as a small "Network/NetItem" document and links
 * to the parent only through a ParentKey attribute. Subclasses call base.Serialize, find that
 * NetItem node and add their own attributes with ptAddXmlAttribute, so the element names here and
 * the subclasses' lookup paths must stay in step.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.UI.NetworkViewer
{
    public class NetworkViewItem
    {
        #region Members

        //to extend the device entry
        protected string m_strExtendedInfo;

        /// <summary>
        /// A null parent makes the item the root of the tree.
        /// </summary>
        private NetworkViewItem m_oParent = null;
        /// <summary>
        /// Stays null until the first Add, so Children can return null.
        /// </summary>
        private List<NetworkViewItem> m_oChildren = null;
        private string m_strType = null;
        private string m_strSubType = "";
        protected string m_strKey = null;
        private string m_strName = null;
        /// <summary>
        /// -1 lies outside AddressManager's valid range, so MakeAddressesConsistent reassigns any
        /// item that keeps this value.
        /// </summary>
        private int m_nN2Address = -1;
        private bool m_bSupportGateway = false;
        private bool m_bSupportXtXp = false;
        private bool m_bSupportIomDevice = false;
        private string m_strFwVersion = "";        

        #endregion

        #region Constructors

        /// <summary>
        /// Type, SubType, Key, Name and N2Address are required, and Int32.Parse throws if N2Address
        /// is not numeric. The support flags are optional, default to false and parse "true" or
        /// "false" in any letter case. Child nodes are not read; the caller must create the
        /// children and Add them.
        /// </summary>
        protected NetworkViewItem(XmlNode oXmlNode, NetworkViewItem oParent)
        {
            m_oParent = oParent;
            m_strType = oXmlNode.Attributes["Type"].Value.ToString(); 
            m_strSubType = oXmlNode.Attributes["SubType"].Value.ToString();
            m_strKey = oXmlNode.Attributes["Key"].Value.ToString();
            m_strName = oXmlNode.Attributes["Name"].Value.ToString();
            m_nN2Address = Int32.Parse(oXmlNode.Attributes["N2Address"].Value);
            //here for backwards compability
            m_bSupportGateway = false;
            if (oXmlNode.Attributes["IsGatewaySupported"] != null)
                m_bSupportGateway =  System.Boolean.Parse(oXmlNode.Attributes["IsGatewaySupported"].Value);
            m_bSupportXtXp = false;
            if (oXmlNode.Attributes["IsXtXpSupported"] != null) 
                m_bSupportXtXp = System.Boolean.Parse(oXmlNode.Attributes["IsXtXpSupported"].Value);
            m_bSupportIomDevice = false;
            if (oXmlNode.Attributes["IsIomSupported"] != null)  
                m_bSupportIomDevice = System.Boolean.Parse(oXmlNode.Attributes["IsIomSupported"].Value);
            if (oXmlNode.Attributes["FWVersion"] != null)
            {
                m_strFwVersion = oXmlNode.Attributes["FWVersion"].Value;
                }

        }

        /// <summary>
        /// A blank item has null Type, Key and Name, an empty SubType and address -1.
        /// </summary>
        protected NetworkViewItem(NetworkViewItem oParent)
        {
            m_oParent = oParent;
        }

        #endregion

        #region public static functions

        public static NetworkViewItem CreateInstance(XmlNode oXmlNode, NetworkViewItem oParent)
        {
            NetworkViewItem oNetworkViewItem = null;
            // The Type value is upper-cased before matching, so "Gateway" and "iom" are also
            // recognised; any other type gives a plain base item.
            switch (oXmlNode.Attributes["Type"].Value.ToUpper())
            {
                case "GATEWAY":
                    oNetworkViewItem = new GatewayNetworkItem(oXmlNode, oParent);
                    break;
                case "IOM":
                    oNetworkViewItem = new IomNetworkItem(oXmlNode, oParent);
                    break;
                default:
                    oNetworkViewItem = new NetworkViewItem(oXmlNode, oParent);
                    break;
            }
            return oNetworkViewItem;
        }

        /// <summary>
        /// Always builds a plain base item, never a subclass.
        /// </summary>
        public static NetworkViewItem CreateInstance(NetworkViewItem oParent)
        {
            return new NetworkViewItem(oParent);
        }
        
        #endregion

        #region Properties

        public string FwVersion
        {
            get { return m_strFwVersion; }
        
        }

        public bool IsRoot
        {
            get { return (m_oParent == null); }
        }

        public bool HasChildren
        {
            // Returns false both before the first Add and after all children are removed.
            get 
            {
                if (m_oChildren == null) return false;
                else return m_oChildren.Count > 0; 
            }
        }

        public List<NetworkViewItem> Children
        {
            get { return m_oChildren; }
        }

        public String Name
        {
            get { return m_strName; }
            set { m_strName = value;}
        }

        public String Type
        {
            get { return m_strType; }
            set { m_strType = value; }
        }

        public String Key
        {
            get { return m_strKey; }
            set { m_strKey = value; }
        }

        public string SubType
        {
            get { return m_strSubType;  }
            set { m_strSubType = value; }
        }

        public bool SupportGateway
        {
            get {return m_bSupportGateway;}
        }

        public bool SupportIomDevice
        {
            get { return m_bSupportIomDevice;}
        }

        public bool SupportXtXp
        {
            get { return m_bSupportXtXp; }
        }

        public int N2Address
        {
            get { return m_nN2Address; }
            set { m_nN2Address = value; }
        }

        public string ExtendedInfo
        {
            get { return m_strExtendedInfo; }
            set { m_strExtendedInfo = value; }
        }
        
        #endregion

        #region Methods

        public void Add(NetworkViewItem oChildNetworkViewItem)
        {
            // Add does not change the child's parent, which is fixed when the child is
            // constructed, so the child must be created with this item as its parent.
            if (m_oChildren == null) m_oChildren = new List<NetworkViewItem>();
            m_oChildren.Add(oChildNetworkViewItem);
        }

        public void Remove()
        {
            // Only valid for a non-root item that has already been added to its parent; on a root,
            // m_oParent is null.
            m_oParent.Children.Remove(this);
        }

        /// <summary>
        /// Builds a new document on each call. The root item gets no ParentKey, which marks it as
        /// the root in the output.
        /// </summary>
        public virtual string Serialize()
        {
            XmlDocument oXmlDoc = new XmlDocument();
            XmlNode oXmlRoot = oXmlDoc.CreateNode(XmlNodeType.Element, "Network", "");
            oXmlDoc.AppendChild(oXmlRoot);
            XmlNode oXmlNode = oXmlDoc.CreateNode(XmlNodeType.Element, "NetItem", "");
            oXmlRoot.AppendChild(oXmlNode);
            
            ptAddXmlAttribute(oXmlNode, "Type", Type);
            ptAddXmlAttribute(oXmlNode, "SubType", SubType);
            ptAddXmlAttribute(oXmlNode, "Key", Key);
            ptAddXmlAttribute(oXmlNode, "Name", Name);
            ptAddXmlAttribute(oXmlNode, "N2Address", N2Address.ToString());
            ptAddXmlAttribute(oXmlNode, "IsGatewaySupported", SupportGateway.ToString());
            ptAddXmlAttribute(oXmlNode, "IsXtXpSupported", SupportXtXp.ToString());
            if (m_oParent != null) ptAddXmlAttribute(oXmlNode, "ParentKey", m_oParent.Key);
            return oXmlDoc.OuterXml;
        }

        protected void ptAddXmlAttribute(XmlNode oXmlNode, string strAttribName, string strAttribValue)
        {
            // SetNamedItem replaces any attribute with the same name, so a second call with the
            // same name keeps only the last value.
            XmlAttribute oXmlAttrib = oXmlNode.OwnerDocument.CreateAttribute(strAttribName);
            oXmlAttrib.Value = strAttribValue;
            oXmlNode.Attributes.SetNamedItem(oXmlAttrib);
        }

        #endregion

    }
}
