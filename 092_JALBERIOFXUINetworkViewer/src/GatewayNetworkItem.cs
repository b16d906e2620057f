/*
 * Gateway network items extend the base item with Device and Enable attributes and keep the
 * gateway's device definition and gateway objects as a raw XML string in ExtendedInfo. One
 * constructor rebuilds an item from a NetItem XML node, and the other creates a new blank one.
 * Serialize starts from the base class XML, reparses it and adds the gateway attributes and an
 * ExtendedInfo element, so its output can be read back by the XML constructor. ExistsAnyGwObject
 * and GetDeviceName parse ExtendedInfo again on every call, so it must hold well-formed XML with a
 * single root element before either is used.
 */
using System;
using System.Xml;

namespace JALBERIO.FX.UI.NetworkViewer
{
    class GatewayNetworkItem : NetworkViewItem
    {
        #region Members

        string 
            _sDevice;

        bool
            _bEnable;

        #endregion

        #region Constructors

        /// <summary>
        /// The Device and Enable attributes are required, because a missing attribute makes the
        /// indexer return null and .Value then throws. ExtendedInfo stores only the inner XML,
        /// without the wrapping ExtendedInfo element, and Serialize adds that wrapper back.
        /// </summary>
        internal GatewayNetworkItem(XmlNode oXmlNode, NetworkViewItem oParent)
            : base(oXmlNode, oParent)
        {
            _sDevice = oXmlNode.Attributes["Device"].Value;
            _bEnable = Convert.ToBoolean(oXmlNode.Attributes["Enable"].Value);
            // gateway extended info, content device definition and gateway objects
            if (oXmlNode.SelectSingleNode("ExtendedInfo") != null)
            {
                ExtendedInfo = oXmlNode.SelectSingleNode("ExtendedInfo").InnerXml;
            }
       }

        /// <summary>
        /// A new gateway starts enabled, with Device and ExtendedInfo still null.
        /// </summary>
        internal GatewayNetworkItem(NetworkViewItem oParent)
            : base(oParent)
        {
            _bEnable = true;
        }

        #endregion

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
        /*
         * ExistsAnyGwObject
         * Checks if the gateway definition contains any gateway objects
         * 
         */ 
        internal bool ExistsAnyGwObject()
        {
            XmlDocument oXmlDoc = new XmlDocument();
            // LoadXml throws if ExtendedInfo is null or not well-formed.
            oXmlDoc.LoadXml(ExtendedInfo);
            XmlNode oXmlRootNode = oXmlDoc.DocumentElement;

            // Get all the Gateway objects defined in the gateway
            if (oXmlRootNode.SelectSingleNode("GatewayObjects") != null)
            {
                XmlNode oGwObjectsRootNode = oXmlRootNode.SelectSingleNode("GatewayObjects");
                // Any child node under GatewayObjects counts as a gateway object.
                if (oGwObjectsRootNode.ChildNodes.Count > 0)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Expects ExtendedInfo to have a root element Gateway with a GwDev child that carries a
        /// Name attribute; otherwise the lookup returns null and the access throws.
        /// </summary>
        internal string GetDeviceName()
        {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(ExtendedInfo);
            XmlNode oXmlIomElem = oXmlDoc.SelectSingleNode("Gateway/GwDev");
            return oXmlIomElem.Attributes["Name"].Value;
        }

        public override string Serialize()
        {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(base.Serialize());
            XmlNode oXmlNode = oXmlDoc.SelectSingleNode("Network/NetItem");
            //at this Position you need to add all Attributes of the derived class 
            ptAddXmlAttribute(oXmlNode, "Device", _sDevice);
            // bool.ToString writes "True" or "False", which Convert.ToBoolean in the XML
            // constructor reads back.
            ptAddXmlAttribute(oXmlNode, "Enable", _bEnable.ToString());
            // Gateway Extended info
            if (ExtendedInfo != null)
            {
                XmlNode oXmlGwNode = oXmlDoc.CreateNode(XmlNodeType.Element, "ExtendedInfo", "");
                oXmlNode.AppendChild(oXmlGwNode);
                // InnerXml parses ExtendedInfo as markup, so it must be a valid XML fragment.
                oXmlGwNode.InnerXml = ExtendedInfo;
            }
            return oXmlDoc.OuterXml;
        }

        #endregion


    }

}
