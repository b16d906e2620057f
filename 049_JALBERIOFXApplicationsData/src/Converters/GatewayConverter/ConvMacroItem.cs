/*
 * Parses a macro's XML node into links to application-object items, keeps each link's
 * Continuations XML aside, and later rewrites the node's RefersTo section from those links. The
 * constructor splits each LinkKey into an object key and an item name, and resolves the object
 * through ConvAppObjects. Other code can then flag links as removed, swap links and carry
 * Continuations over with MoveContinuations. After that it calls ModifyXmlNode or RemoveXmlNode on
 * the same document. ConvMacroLink points back to its macro, whose Direction decides both the RIN
 * or ROU segment written and the wording of ToString.
 */
using System;
using System.Xml;
using System.Collections.Generic;

using JALBERIO.Common.Items;
using JALBERIO.Utilities;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvMacroItem
    {
        private string m_strName;
        private eDirection m_eDirection;
        private XmlNode m_oXmlNode;
        /// <summary>
        /// Links in the order their Link nodes appear under RefersTo; ModifyXmlNode writes them
        /// back in this order.
        /// </summary>
        List<ConvMacroLink> m_oListMacroLinks = new List<ConvMacroLink>();
        /// <summary>
        /// Keyed by link instance, because ConvMacroLink overrides no equality: a replacement link
        /// finds no entry until MoveContinuations copies one over. Links without a Continuations
        /// node have no entry.
        /// </summary>
        Dictionary<ConvMacroLink, string> m_oDictContinuations = new Dictionary<ConvMacroLink, string>();


        /// <summary>
        /// Each RefersTo/Link must have a LinkKey child; e.g. "OBJ1\RIN\ITEM" yields object key
        /// "OBJ1" and item "ITEM". A node without links leaves the list empty. The node must stay
        /// attached to a parent for RemoveXmlNode to work.
        /// </summary>
        internal ConvMacroItem(XmlNode oXmlNode, eDirection eMacroLinkType, ConvAppObjects oAppObjects)
        {
            m_oXmlNode = oXmlNode;
            m_eDirection = eMacroLinkType;

            m_strName = oXmlNode.Name;

            foreach (XmlNode oXmlNodeLink in oXmlNode.SelectNodes("RefersTo/Link"))
            {
                string strLinkKey = oXmlNodeLink.SelectSingleNode("LinkKey").InnerText;
                string strAppObject = pGetObjectKeyFromLinkKey(strLinkKey);
                ConvAppObject oAppObject = oAppObjects.GetItem(strAppObject);
                string strItemName = pGetObjectItemFromLinkKey(strLinkKey);

                ConvMacroLink oMacroLink = new ConvMacroLink(this, oAppObject, strItemName);
                m_oListMacroLinks.Add(oMacroLink);

                // Each link's Continuations stream is kept and written back onto that link only.
                XmlNode oXmlNodeContinuations = oXmlNodeLink.SelectSingleNode("Continuations");
                if (oXmlNodeContinuations != null)
                {
                    // InnerXml stores the inner markup as a string, so it can be re-created under
                    // the rewritten Link node after the original node is gone.
                    m_oDictContinuations[oMacroLink] = oXmlNodeContinuations.InnerXml;
                }
            }
        }

        #region Internal methods

        internal List<ConvMacroLink> Links
        {
            get { return m_oListMacroLinks; }
        }

        internal string Name
        {
            get { return m_strName; }
        }

        internal eDirection Direction
        {
            get { return m_eDirection; }
        }

        /// <summary>
        /// A link that replaces another takes over that link's Continuations.
        /// </summary>
        internal void MoveContinuations(ConvMacroLink oOldLink, ConvMacroLink oNewLink)
        {
            string strContinuations;
            // The old link keeps its entry; the new link gets a copy, overwriting any entry it
            // already had. If the old link has none, nothing changes.
            if (m_oDictContinuations.TryGetValue(oOldLink, out strContinuations))
            {
                m_oDictContinuations[oNewLink] = strContinuations;
            }
        }

        internal void RemoveXmlNode()
        {
            // Detaches the macro's node from its parent; m_oXmlNode still refers to the detached
            // node afterwards.
            m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
        }

        internal void ModifyXmlNode()
        {
            XmlNode oXmlNodeRefersTo = null;

            // The existing RefersTo is removed first, so the section is rebuilt from Links alone
            // instead of being appended to the old entries.
            XmlNode oXmlNodeRefersToOld = m_oXmlNode.SelectSingleNode("RefersTo");
            if (oXmlNodeRefersToOld != null)
            {
                oXmlNodeRefersToOld.ParentNode.RemoveChild(oXmlNodeRefersToOld);
            }

            ConvXmlUtility oXmlUtility = new ConvXmlUtility(m_oXmlNode.OwnerDocument);

            // Input macros write "\RIN\" keys and drop links flagged IsRemoved; output macros
            // write "\ROU\" keys for every link in Links.
            if (m_eDirection == eDirection.Input)
            {
                foreach (ConvMacroLink oMacroLink in Links)
                {
                    if (!oMacroLink.IsRemoved)
                    {
                        // The key is rebuilt from the object's GlobalKey, not from the original
                        // LinkKey text, so a link moved to another object gets that object's key.
                        string strLink = oMacroLink.AppObject.GlobalKey + @"\RIN\" + oMacroLink.ItemName;

                        // The old RefersTo is already gone, so this creates one RefersTo for the
                        // first written link and reuses it for the rest. If no link is written,
                        // the node ends up with no RefersTo at all.
                        if (m_oXmlNode.SelectSingleNode("RefersTo") == null)
                        {
                            oXmlNodeRefersTo = oXmlUtility.AppendNode(m_oXmlNode, "RefersTo");
                        }

                        XmlNode oXmlNodeLink = oXmlUtility.AppendNode(oXmlNodeRefersTo, "Link");
                        oXmlUtility.AppendValueNode(oXmlNodeLink, "LinkKey", strLink);

                        string strContinuations;
                        if (m_oDictContinuations.TryGetValue(oMacroLink, out strContinuations))
                        {
                            // Continuations
                            XmlNode oXmlNodeContinuations = oXmlUtility.AppendNode(oXmlNodeLink, "Continuations");
                            // Assigning InnerXml re-parses the stored markup into child nodes of
                            // the new Continuations element.
                            oXmlNodeContinuations.InnerXml = strContinuations;
                        }
                    }
                }
            }
            else  // ConvOutput
            {
                foreach (ConvMacroLink oMacroLink in Links)
                {
                    if (m_oXmlNode.SelectSingleNode("RefersTo") == null)
                    {
                        oXmlNodeRefersTo = oXmlUtility.AppendNode(m_oXmlNode, "RefersTo");
                    }

                    string strLink = oMacroLink.AppObject.GlobalKey + @"\ROU\" + oMacroLink.ItemName;

                    XmlNode oXmlNodeLink = oXmlUtility.AppendNode(oXmlNodeRefersTo, "Link");
                    oXmlUtility.AppendValueNode(oXmlNodeLink, "LinkKey", strLink);

                    string strContinuations;
                    if (m_oDictContinuations.TryGetValue(oMacroLink, out strContinuations))
                    {
                        // Continuations
                        XmlNode oXmlNodeContinuations = oXmlUtility.AppendNode(oXmlNodeLink, "Continuations");
                        oXmlNodeContinuations.InnerXml = strContinuations;
                    }
                }
            }
        }

        #endregion
        #region Private methods

        /// <summary>
        /// Returns the text before the first backslash. A key with no backslash makes IndexOf
        /// return -1, and Substring then throws ArgumentOutOfRangeException.
        /// </summary>
        string pGetObjectKeyFromLinkKey(string strLinkKey)
        {
            int i = strLinkKey.IndexOf('\\');

            return strLinkKey.Substring(0, i);
        }

        /// <summary>
        /// Returns the text after the last backslash, or the whole key if it has none, since
        /// LastIndexOf then returns -1.
        /// </summary>
        string pGetObjectItemFromLinkKey(string strLinkKey)
        {
            int i = strLinkKey.LastIndexOf('\\');

            return strLinkKey.Substring(i + 1);
        }

        #endregion

        #region Overriden methods

        public override string ToString()
        {
            return m_strName;
        }
        #endregion
    }

    /// <summary>
    /// One reference from a macro to an item of an application object; IsRemoved can only be set,
    /// never cleared.
    /// </summary>
    internal class ConvMacroLink
    {
        ConvAppObject m_oAppObject;
        string m_strItemName;
        ConvMacroItem m_oMacroItem;
        bool m_bIsRemoved;

        internal ConvMacroLink(ConvMacroItem oMacroItem, ConvAppObject oAppObject, string strItemName)
        {
            m_oMacroItem = oMacroItem;
            m_oAppObject = oAppObject;
            m_strItemName = strItemName;
        }

        internal void SetRemoved()
        {
            m_bIsRemoved = true;
        }

        #region Public properties

        internal ConvAppObject AppObject
        {
            get { return m_oAppObject; }
        }

        internal string ItemName
        {
            get { return m_strItemName; }
        }

        internal ConvMacroItem MacroItem
        {
            get { return m_oMacroItem; }
        }

        internal bool IsRemoved
        {
            get { return m_bIsRemoved; }
        }

        #endregion

        #region Overriden methods

        /// <summary>
        /// The text follows the direction of flow: an input reads "Macro" to "Object\Item", an
        /// output reads "Object\Item" to "Macro". It uses the object's UserName, not its GlobalKey.
        /// </summary>
        public override string ToString()
        {
            string strText = null;

            if (m_oMacroItem.Direction == eDirection.Input)
            {
                strText = "\"" + m_oMacroItem.Name + "\" to \"" + m_oAppObject.UserName + "\\" + m_strItemName + "\"";
            }
            else
            {
                strText = "\"" + m_oAppObject.UserName + "\\" + m_strItemName + "\" to \"" + m_oMacroItem.Name + "\"";
            }

            return strText;
        }
        #endregion
    }
}
