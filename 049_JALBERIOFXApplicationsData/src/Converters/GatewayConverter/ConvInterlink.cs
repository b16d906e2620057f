/*
 * Represents one interlink item of the input XML: a connection from a source application object to
 * a target object, with each end given by an object index and a sub-index. The constructor
 * resolves both ends to objects; for gateway ends it also resolves the output or input name at the
 * sub-index. The object and sub-index properties can be set, so the connection can be redirected.
 * ModifyXmlNode then either drops the item or rebuilds it from the objects' current indexes,
 * keeping any Continuations content as it was.
 */
using System;
using System.Xml;
using System.Text;

using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	class ConvInterlink
	{
        #region members
        private string m_strSourceItem;
        private string m_strTargetItem;

        private string m_strSourceType;
        private string m_strTargetType;

        private int m_nSourceSubIndex;
        private int m_nTargetSubIndex;

        private ConvAppObject m_oSourceAppObject;
        private ConvAppObject m_oTargetAppObject;

        private bool m_bIsRemoved;

        private XmlNode m_oXmlNode;

        private string m_strContinuationsXmlStream;
        #endregion members

        #region csts & dtor

        /// <summary>
        /// Every Source and Target child (Type, Index, SubIndex) must exist and all three numbers
        /// must be integers; otherwise a null node or int.Parse throws. Continuations is optional.
        /// </summary>
        internal ConvInterlink(XmlNode oXmlNode, ConvAppObjects oAppObjects)
		{
            m_oXmlNode = oXmlNode;

            m_strSourceType = oXmlNode.SelectSingleNode("Source/Type").InnerText;
            int nSourceIndex = int.Parse(oXmlNode.SelectSingleNode("Source/Index").InnerText);
            m_nSourceSubIndex = int.Parse(oXmlNode.SelectSingleNode("Source/SubIndex").InnerText);

            m_strTargetType = oXmlNode.SelectSingleNode("Target/Type").InnerText;
            int nTargetIndex = int.Parse(oXmlNode.SelectSingleNode("Target/Index").InnerText);
            m_nTargetSubIndex = int.Parse(oXmlNode.SelectSingleNode("Target/SubIndex").InnerText);

            XmlNode oXmlNodeCont = oXmlNode.SelectSingleNode("Continuations");

            if (oXmlNodeCont != null)
                m_strContinuationsXmlStream = oXmlNodeCont.InnerXml;

            m_oSourceAppObject = oAppObjects[nSourceIndex];
            m_oTargetAppObject = oAppObjects[nTargetIndex];

            // Item names are resolved only for gateway ends and stay null otherwise; ToString uses
            // that to decide whether to print them.
            if (m_oSourceAppObject.IsGateway)
            {
                m_strSourceItem = m_oSourceAppObject.Profile.GetOutputName(m_nSourceSubIndex);
            }
            if (m_oTargetAppObject.IsGateway)
            {
                m_strTargetItem = m_oTargetAppObject.Profile.GetInputName(m_nTargetSubIndex);
            }
        }

        #endregion csts & dtor

        #region Properties

        /// <summary>
        /// True when either end is a gateway object, meaning one of the objects the conversion
        /// replaces.
        /// </summary>
        internal bool ToBeMoved
        {
            get { return m_oSourceAppObject.IsGateway || m_oTargetAppObject.IsGateway; }
        }

        internal ConvAppObject SourceObject
        {
            get { return m_oSourceAppObject; }
            set { m_oSourceAppObject = value; }
        }

        internal ConvAppObject TargetObject 
        {
            get { return m_oTargetAppObject; }
            set { m_oTargetAppObject = value; }
        }

        internal string SourceItem
        {
            get { return m_strSourceItem; }
        }

        internal string TargetItem
        {
            get { return m_strTargetItem; }
        }

        internal bool IsRemoved
        {
            get {return m_bIsRemoved;}
        }

        internal void SetRemoved()
        {
            m_bIsRemoved = true;
        }

        internal int TargetSubIndex
        {
            get { return m_nTargetSubIndex; }
            set { m_nTargetSubIndex = value; }
        }

        internal int SourceSubIndex
        {
            get { return m_nSourceSubIndex; }
            set { m_nSourceSubIndex = value; }
        }
        #endregion

        #region Methods

        /// <summary>
        /// This must run at most once. The parent is captured first because RemoveChild clears
        /// ParentNode, and afterwards the field still points at the detached node. Indexes are read
        /// from the objects at call time, so they reflect any removal and remapping done before.
        /// </summary>
        internal void ModifyXmlNode()
        {
            ConvXmlUtility oXmlUtility = new ConvXmlUtility(m_oXmlNode.OwnerDocument);
            XmlNode oLinksNode = m_oXmlNode.ParentNode;

            if (this.IsRemoved)
            {
                m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
                return;
            }

            // The old item is always removed and a new one is built under the same parent, rather
            // than editing the old one in place.
            m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
            
            XmlNode oInterlinkXmlNode = oXmlUtility.AppendNode(oLinksNode, "Item");

            XmlNode oXmlNodeSource = oXmlUtility.AppendNode(oInterlinkXmlNode, "Source");
            oXmlUtility.AppendValueNode(oXmlNodeSource, "Type", m_strSourceType);
            oXmlUtility.AppendValueNode(oXmlNodeSource, "Index", m_oSourceAppObject.Index.ToString());
            oXmlUtility.AppendValueNode(oXmlNodeSource, "SubIndex", this.m_nSourceSubIndex.ToString());

            XmlNode oXmlNodeTarget = oXmlUtility.AppendNode(oInterlinkXmlNode, "Target");
            oXmlUtility.AppendValueNode(oXmlNodeTarget, "Type", m_strTargetType);
            oXmlUtility.AppendValueNode(oXmlNodeTarget, "Index", m_oTargetAppObject.Index.ToString());
            oXmlUtility.AppendValueNode(oXmlNodeTarget, "SubIndex", this.m_nTargetSubIndex.ToString());


            if (m_strContinuationsXmlStream != null)
            {
                XmlNode oXmlNodeCont = oXmlUtility.AppendNode(oInterlinkXmlNode, "Continuations");
                oXmlNodeCont.InnerXml = m_strContinuationsXmlStream;
            }
        }

        /// <summary>
        /// Produces, for example, from "AHU1\OUT3" to "LOOP2", with the item part shown only on
        /// gateway ends.
        /// </summary>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("from \"");
            sb.Append(m_oSourceAppObject.UserName);
            if (m_strSourceItem != null)
            {
                sb.Append("\\" + m_strSourceItem);
            }
            sb.Append("\" to \"");

            sb.Append(m_oTargetAppObject.UserName);
            if (m_strTargetItem != null)
            {
                sb.Append("\\" + m_strTargetItem);
            }
            sb.Append("\"");

            return sb.ToString();
        }
        #endregion
    }
}
