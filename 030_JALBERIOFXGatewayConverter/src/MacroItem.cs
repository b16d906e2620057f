/*
 * Models one macro entry of the project XML together with its links to application objects, so the
 * entry can be rewritten after objects are removed and renumbered. The constructor splits each
 * stored link key into an object key and an item name, resolves the object through AppObjects, and
 * keeps any Continuations XML for each link. ModifyXmlNode later discards the RefersTo element and
 * rebuilds it from the current links, writing each object's current GlobalKey and restoring the
 * kept Continuations. Keys are read at that moment, so RemapKeys must run first for the written
 * keys to match the new positions.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System;
    using System.Collections.Generic;
    using System.Xml;

    internal class MacroItem
    {
        private string m_strName;
        private Directions m_eDirection;
        private List<MacroLink> m_oListMacroLinks = new List<MacroLink>();
        private XmlNode m_oXmlNode = null;
        /// <summary>
        /// Keyed by the link object rather than by its key text, so a replacement link needs
        /// MoveContinuations to inherit the entry.
        /// </summary>
        private Dictionary<MacroLink, string> m_oDictContinuations = new Dictionary<MacroLink, string>();

        internal MacroItem(XmlNode oXmlNode, Directions eMacroLinkType, AppObjects oAppObjects)
        {
            m_oXmlNode = oXmlNode;
            m_eDirection = eMacroLinkType;
            // The element's own tag name serves as the macro name.
            m_strName = oXmlNode.Name;

            // Create links:
            foreach (XmlNode oXmlNodeRefersTo in oXmlNode.SelectNodes("RefersTo/Link"))
            {
                string strLinkKey = oXmlNodeRefersTo.SelectSingleNode("LinkKey").InnerText;

                string strObjKey = pGetObjectKeyFromLinkKey(strLinkKey);
                // Returns null when no object currently has that key, and the link is created with
                // that null anyway.
                AppObject oAppObject = oAppObjects.GetItem(strObjKey);

                // Example: the LinkKey O3\RIN\LEVEL gives object key O3 and item name LEVEL. The
                // middle segment is dropped here and regenerated from Direction on write.
                string strItemName = pGetObjectItemFromLinkKey(strLinkKey);

                MacroLink oMacroLink = new MacroLink(this, oAppObject, strItemName);
                m_oListMacroLinks.Add(oMacroLink);

                // Holds list of 'Continuations' for converting VisiWin 6.2 to 6.2S:
                XmlNode oXmlNodeContinuations = oXmlNodeRefersTo.SelectSingleNode("Continuations");
                if (oXmlNodeContinuations != null)
                {
                    // Each link's Continuations is kept and restored onto that link only.
                    m_oDictContinuations[oMacroLink] = oXmlNodeContinuations.InnerXml;
                }
            }
        }

        internal List<MacroLink> Links { get { return m_oListMacroLinks; } }
        internal string Name { get { return m_strName; } }
        internal Directions Direction { get { return m_eDirection; } }

        // A link that replaces another takes over that link's Continuations.
        internal void MoveContinuations(MacroLink oOldLink, MacroLink oNewLink)
        {
            string strContinuations;
            // The old link's entry is copied, not moved. If the old link has no entry, nothing
            // changes.
            if (m_oDictContinuations.TryGetValue(oOldLink, out strContinuations))
                m_oDictContinuations[oNewLink] = strContinuations;
        }

        internal void RemoveXmlNode()
        {
            m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
        }

        internal void ModifyXmlNode()
        {
            XmlNode oXmlNodeLink = null;

            // Removes 'RefersTo':
            // ==================
            XmlNode oXmlNodeRefTo = m_oXmlNode.SelectSingleNode("RefersTo");
            if (oXmlNodeRefTo != null)
            {
                // The whole element is removed first, so links that are no longer in Links
                // disappear from the XML.
                oXmlNodeRefTo.ParentNode.RemoveChild(oXmlNodeRefTo);
            }

            // Modify links:
            XmlUtility oXmlUtils = new XmlUtility(m_oXmlNode.OwnerDocument);

            if (m_eDirection == Directions.Input)
            {
                foreach (MacroLink oLink in Links)
                {
                    // Links flagged as removed are left out of the rebuilt XML.
                    if (oLink.IsRemoved)
                        continue;

                    // Input links use the RIN segment. For example, an object at index 1 with item
                    // LEVEL gives O2\RIN\LEVEL.
                    string strLinkKey = oLink.AppObject.GlobalKey + "\\RIN\\" + oLink.ItemName;
                    // RefersTo is created only when the first link is written, so a macro whose
                    // links are all skipped ends up with no RefersTo element.
                    if (m_oXmlNode.SelectSingleNode("RefersTo") == null)
                        oXmlNodeRefTo = oXmlUtils.AppendNode(m_oXmlNode, "RefersTo");

                    oXmlNodeLink = oXmlUtils.AppendNode(oXmlNodeRefTo, "Link");
                    oXmlUtils.AppendValueNode(oXmlNodeLink, "LinkKey", strLinkKey);

                    // Restores 'Continuations':
                    string strContinuations;
                    if (m_oDictContinuations.TryGetValue(oLink, out strContinuations))
                    {
                        XmlNode oXmlNodeContinuations = oXmlUtils.AppendNode(oXmlNodeLink, "Continuations");
                        // The kept markup is put back unchanged under the new Link element.
                        oXmlNodeContinuations.InnerXml = strContinuations;
                    }
                }
            }
            else
            {
                 foreach (MacroLink oLink in Links)
                 {
                     if (m_oXmlNode.SelectSingleNode("RefersTo") == null)
                         oXmlNodeRefTo = oXmlUtils.AppendNode(m_oXmlNode, "RefersTo");
                     // Output links use the ROU segment instead.
                     string strLinkKey = oLink.AppObject.GlobalKey + "\\ROU\\" + oLink.ItemName;

                     oXmlNodeLink = oXmlUtils.AppendNode(oXmlNodeRefTo, "Link");
                     oXmlUtils.AppendValueNode(oXmlNodeLink, "LinkKey", strLinkKey);

                     // Restores 'Continuations':
                     string strContinuations;
                     if (m_oDictContinuations.TryGetValue(oLink, out strContinuations))
                     {
                         XmlNode oXmlNodeContinuations = oXmlUtils.AppendNode(oXmlNodeLink, "Continuations");
                         oXmlNodeContinuations.InnerXml = strContinuations;
                     }
                 }
            }
        }

        private string pGetObjectKeyFromLinkKey(string strLinkKey)
        {
            // E.G.: "O111\\ROU\\CATEGORY"
            int nSlashPos = strLinkKey.IndexOf('\\');
            // Returns the text before the first backslash. A key with no backslash makes Substring
            // throw, because IndexOf returns -1.
            return strLinkKey.Substring(0, nSlashPos);
        }

        private string pGetObjectItemFromLinkKey(string strLinkKey)
        {
            // E.G.: "O111\\ROU\\CATEGORY"
            int nSlashPos = strLinkKey.LastIndexOf('\\');
            // Returns the text after the last backslash. With no backslash, LastIndexOf returns
            // -1, so the whole key is returned.
            return strLinkKey.Substring(nSlashPos+1);
        }

        public override string ToString()
        {
            return m_strName;
        }
    }
}
