/*
 * IOM network items follow the same pattern as gateway items: Device and Enable attributes plus
 * raw extended XML in ExtendedInfo. They also hold a firmware version string that is kept only in
 * memory and is not written by Serialize. IomType turns the inherited SubType string into an
 * IOMType value. Items are rebuilt from a NetItem node through the XML constructor, or created
 * blank through the parent-only constructor.
 */
using System;
using System.Xml;

namespace JALBERIO.FX.UI.NetworkViewer
{
    public class IomNetworkItem : NetworkViewItem
    {
        #region Members
        string
        _sDevice;

        bool
        _bEnable;

        private string
            _iomFwVersion;
        #endregion

        #region Constructors

        internal IomNetworkItem(NetworkViewItem oParent) : base(oParent)
        {
            // A new item starts with firmware version "V0001", Enable false and Device null.
            _iomFwVersion = "V0001";
        }

        internal IomNetworkItem(XmlNode oXmlNode, NetworkViewItem oParent)
            : base(oXmlNode, oParent)
        {
            // Device and Enable are required attributes; if either is missing, the .Value access
            // throws.
            _sDevice = oXmlNode.Attributes["Device"].Value;
            _bEnable = Convert.ToBoolean(oXmlNode.Attributes["Enable"].Value);

            // Iom extended info
            if (oXmlNode.SelectSingleNode("ExtendedInfo") != null)
            {
                // The firmware version is set only when an ExtendedInfo element exists; otherwise
                // it stays null.
                _iomFwVersion = "V0001";
                ExtendedInfo = oXmlNode.SelectSingleNode("ExtendedInfo").InnerXml;
            }
        }
        #endregion

        /// <summary>
        /// Expects ExtendedInfo to have a root element Iom with an IomDev child that carries a Name
        /// attribute.
        /// </summary>
        internal string GetDeviceName()
        {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(ExtendedInfo);
            XmlNode oXmlIomElem = oXmlDoc.SelectSingleNode("Iom/IomDev");
            return oXmlIomElem.Attributes["Name"].Value;
        }

        #region Properties

        internal string Device
        {
            get
            {
                return _sDevice;
            }

            set
            {
                _sDevice = value;
            }
        }

        internal bool Enable
        {
            get
            {
                return _bEnable;
            }

            set
            {
                _bEnable = value;
            }
        }   

        #endregion

        #region Methods
        /// <summary>
        /// Enable is written as "true" or "false" from _bEnable. IomFwVersion is not
        /// written.
        /// </summary>
        public override string Serialize()
        {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(base.Serialize());
            XmlNode oXmlNode = oXmlDoc.SelectSingleNode("Network/NetItem");
            //at this Position you need to add all Attributes of the derived class 
            ptAddXmlAttribute(oXmlNode, "Enable", _bEnable ? "true" : "false"); 
            // The constructor reads attributes by name, so writing Enable before Device has no
            // effect on reading them back.
            ptAddXmlAttribute(oXmlNode, "Device", _sDevice);
            // Iom Extended info
            if (ExtendedInfo != null)
            {
                XmlNode oXmlIomNode = oXmlDoc.CreateNode(XmlNodeType.Element, "ExtendedInfo", "");
                oXmlNode.AppendChild(oXmlIomNode);
                oXmlIomNode.InnerXml = ExtendedInfo;
            }
            return oXmlDoc.OuterXml;
        }

        #endregion

        #region new properties

        public IOMType IomType
        {
            // Enum.Parse matches case-sensitively and throws when SubType is empty or not an
            // IOMType name.
            get { return (IOMType)Enum.Parse(typeof(IOMType), this.SubType); }
        }

        public string IomFwVersion
        {
            get
            {
                return _iomFwVersion;
            }
            set
            {
                _iomFwVersion = value;
            }
        }
        #endregion 
    }

}
