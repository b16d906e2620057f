/*
 * Re-targets the connections of a macro configuration from gateway objects to the new app objects
 * of their gateway devices, then writes the result back into the XML. The constructor reads the
 * interlinks and the macro's input and output references out of the document, MoveConnections
 * rewires them, and ApplyChanges pushes each item's state back into its node. Rewiring works on
 * the ObjectItems found in the app objects' profiles. A link that takes an item marks it
 * connected, and an input that is already connected refuses another link, so the order in which
 * links are processed decides which link survives. Links that find no replacement are dropped and
 * reported as warnings to the ConversionErrors singleton.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Xml;

namespace JALBERIO.FX.GatewayConverter
{
    internal class ConnectionsManager
    {
        XmlDocument m_oXmlDocApd = null;
        AppObjects m_oAppObjects = null;
        /// <summary>
        /// Holds every InReferences child and that child's Fields children in one flat list, and
        /// treats all of them as inputs.
        /// </summary>
        List<MacroItem> m_oListMacroInputs = new List<MacroItem>();
        /// <summary>
        /// Holds only the direct OutReferences children; any Fields under them are not read.
        /// </summary>
        List<MacroItem> m_oListMacroOutputs = new List<MacroItem>();
        List<Interlink> m_oListInterlinks = new List<Interlink>();

        /// <summary>
        /// Fills the three lists from fixed paths under Configuration/AppObjects/O_Macro. A missing
        /// InReferences or OutReferences node just leaves that list empty, and SelectNodes yields
        /// an empty list when no Connections items exist.
        /// </summary>
        internal ConnectionsManager(XmlDocument oXmlDocApd, AppObjects oAppObjects)
        {
            MacroItem oMacroItem = null;
            XmlNode oRootNode = null;

            m_oXmlDocApd = oXmlDocApd;
            m_oAppObjects = oAppObjects;

            XmlNodeList oItemNodes = m_oXmlDocApd.SelectNodes("Configuration/AppObjects/O_Macro/I_Configuration/Connections/Item");

            foreach (XmlNode oItemNode in oItemNodes)
            {
                Interlink oInterlink = new Interlink(oItemNode, m_oAppObjects);

                m_oListInterlinks.Add(oInterlink);
            }

            oRootNode = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_AppObject/InReferences");
            if (oRootNode != null)
            {
                foreach (XmlNode oItemNode in oRootNode.ChildNodes)
                {
                    oMacroItem = new MacroItem(oItemNode, Directions.Input, m_oAppObjects);
                    m_oListMacroInputs.Add(oMacroItem);

                    XmlNode oFieldsNode = oItemNode.SelectSingleNode("Fields");
                    if (oFieldsNode != null)
                    {
                        // Field items are added right after their parent, so the order is parent,
                        // its fields, next parent.
                        foreach (XmlNode oSubItemNode in oFieldsNode)
                        {
                            oMacroItem = new MacroItem(oSubItemNode, Directions.Input, m_oAppObjects);
                            m_oListMacroInputs.Add(oMacroItem);
                        }
                    }
                }
            }

            oRootNode = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_AppObject/OutReferences");
            if (oRootNode != null)
            {
                foreach (XmlNode oItemNode in oRootNode.ChildNodes)
                {
                    oMacroItem = new MacroItem(oItemNode, Directions.Output, m_oAppObjects);
                    m_oListMacroOutputs.Add(oMacroItem);
                }
            }
        }

        /// <summary>
        /// For each interlink marked ToBeMoved, a gateway source moves to the first new app object
        /// of its device whose profile has a matching output, and a gateway target moves to the
        /// first one with a matching input; the object and sub-index are both rewritten. Ends that
        /// are not gateways are left as they are.
        /// </summary>
        private void pMoveInterlinks()
        {
            GwDevice oGwDevice = null;
            GwObject oGwObject = null;
            bool bLinkReplaced = false;
            string strMsg;
            string strDeviceName = null;

            foreach (Interlink oInterlink in m_oListInterlinks)
            {
                // bLinkReplaced is reset before the source and the target blocks, so a target
                // with no match triggers the warning below even if the source was replaced.
                bLinkReplaced = false;

                if (false == oInterlink.ToBeMoved)
                    continue;

                // Source
                if (oInterlink.SourceObject.IsGateway)
                {
                    oGwObject = (GwObject)oInterlink.SourceObject;

                    oGwDevice = Utility.GetDeviceFromObjectItem(oGwObject, oInterlink.SourceItem, out strDeviceName);
                    Debug.Assert(null != oGwDevice, "pMoveInterlinks() - Can't retrieve Gateway Device");

                    foreach (AppObject oAppObject in oGwDevice.NewAppObjects)
                    {
                        // The item name is cut after the device's user name and one separator
                        // character, e.g. UserName "Dev" and SourceItem "Dev_Fan" give
                        // Substring(4) = "Fan".
                        strDeviceName = oInterlink.SourceItem.Substring(oGwDevice.UserName.Length + 1);
                        ObjectItem oObjectItem = oAppObject.Profile.FindOutput(strDeviceName);
                        if (null != oObjectItem)
                        {
                            // Outputs are marked connected without an IsConnected check, so
                            // several interlinks may start from the same output.
                            oObjectItem.SetConnected();

                            oInterlink.SourceObject = oAppObject;
                            // The sub-index comes from the matched ObjectItem, so the link now
                            // points at that item's position in the new object's profile.
                            oInterlink.SourceSubIndex = oObjectItem.Index;

                            bLinkReplaced = true;
                            break;
                        }
                    }

                    if (false == bLinkReplaced)
                    {
                        oInterlink.SetRemoved();
                        strMsg = "Link \"" + oInterlink.ToString() + "\" has been removed";
                        ConversionErrors.GetInstance().Add(new ConversionError(ConversionError.Level.Warning, strMsg));
                    }
                }

                // Target
                if (oInterlink.TargetObject.IsGateway)
                {
                    bLinkReplaced = false;
                    oGwObject = (GwObject)oInterlink.TargetObject;

                    oGwDevice = Utility.GetDeviceFromObjectItem(oGwObject, oInterlink.TargetItem, out strDeviceName);
                    Debug.Assert(null != oGwDevice, "pMoveInterlinks() - Can't retrieve Gateway Device");

                    foreach (AppObject oAppObject in oGwDevice.NewAppObjects)
                    {
                        strDeviceName = oInterlink.TargetItem.Substring(oGwDevice.UserName.Length + 1);
                        ObjectItem oObjectItem = oAppObject.Profile.FindInput(strDeviceName);
                        if (null != oObjectItem)
                        {
                            // An input can take only one link. A second link to an already
                            // connected input is removed, with the warning below, because
                            // bLinkReplaced stays false.
                            if (oObjectItem.IsConnected)
                            {
                                oInterlink.SetRemoved();
                                break;
                            }

                            oObjectItem.SetConnected();

                            oInterlink.TargetObject = oAppObject;
                            oInterlink.TargetSubIndex = oObjectItem.Index;

                            bLinkReplaced = true;
                            break;
                        }
                    }

                    if (false == bLinkReplaced)
                    {
                        oInterlink.SetRemoved();
                        strMsg = "Link \"" + oInterlink.ToString() + "\" has been removed";
                        ConversionErrors.GetInstance().Add(new ConversionError(ConversionError.Level.Warning, strMsg));
                    }
                }
            }
        }

        /// <summary>
        /// Replaces each link of each macro item that points at a gateway object with a new
        /// MacroLink. The new link goes to the first new app object of the same device whose
        /// profile has a matching input (for input items) or a matching output (for output items).
        /// Links to objects that are not gateways are kept.
        /// </summary>
        private void pMoveMacroLinks(List<MacroItem> oListMacroItems)
        {
            string strMsg = null;
            AppObject oAppObject = null;
            GwObject oGwObject = null;

            foreach (MacroItem oMacroItem in oListMacroItems)
            {
                // Changes are gathered here and applied after the inner loop, so Links is not
                // modified while it is being enumerated.
                List<MacroLink> oListToRemove = new List<MacroLink>();
                List<MacroLink> oListToAdd = new List<MacroLink>();

                foreach (MacroLink oMacroLink in oMacroItem.Links)
                {
                    bool bLinkReplaced = false;

                    oAppObject = oMacroLink.AppObject;

                    if (oAppObject.IsGateway)
                    {
                        oGwObject = (GwObject)oAppObject;

                        string strDeviceName = null;
                        // Here the item name is the one returned through the out parameter, not a
                        // substring as in pMoveInterlinks.
                        GwDevice oGwDevice = Utility.GetDeviceFromObjectItem(oGwObject, oMacroLink.ItemName, out strDeviceName);
                        Debug.Assert(null != oGwDevice, "pMoveMacroLinks() - Can't retrieve Gateway Device");

                        // The link is queued for removal once, before the search, so a gateway
                        // link is always dropped, also when no replacement is found or the device
                        // has no new objects.
                        oListToRemove.Add(oMacroLink);
                        foreach (AppObject oAppObject2 in oGwDevice.NewAppObjects)
                        {
                            if (Directions.Input == oMacroItem.Direction)
                            {
                                ObjectItem oObjectItem = oAppObject2.Profile.FindInput(strDeviceName);
                                if (null != oObjectItem)
                                {
                                    // An input already taken, in this pass or an earlier one, gets
                                    // the old link marked removed; no new link is queued, so the
                                    // warning below is raised and the link is dropped.
                                    if (oObjectItem.IsConnected)
                                    {
                                        oMacroLink.SetRemoved();
                                        break;
                                    }

                                    oObjectItem.SetConnected();

                                    bLinkReplaced = true;
                                    MacroLink oNewLink = new MacroLink(oMacroItem, oAppObject2, oObjectItem.Name);
                                    // MoveContinuations is called while the old link is still in
                                    // Links, because the removal happens only after the loop.
                                    oMacroItem.MoveContinuations(oMacroLink, oNewLink);
                                    oListToAdd.Add(oNewLink);
                                    break;
                                }
                            }
                            else
                            {
                                ObjectItem oObjectItem = oAppObject2.Profile.FindOutput(strDeviceName);
                                if (null != oObjectItem)
                                {
                                    // Unlike inputs, outputs accept the link even if they are
                                    // already connected.
                                    oObjectItem.SetConnected();

                                    bLinkReplaced = true;
                                    MacroLink oNewLink = new MacroLink(oMacroItem, oAppObject2, oObjectItem.Name);
                                    oMacroItem.MoveContinuations(oMacroLink, oNewLink);
                                    oListToAdd.Add(oNewLink);
                                    break;
                                }
                            }
                        }

                        if (false == bLinkReplaced)
                        {
                            strMsg = "Link from MacroItem \"" + oMacroItem.Name +
                                     "\" to \"" + oMacroLink.ItemName +
                                     "\" of object \"" + oMacroLink.AppObject.UserName +
                                     "\" has been removed";
                            ConversionErrors.GetInstance().Add(new ConversionError(ConversionError.Level.Warning, strMsg));
                        }
                    }
                } // Loop thru all MacroItem.Links

                // New links are appended at the end, so a replaced link changes its position in
                // Links.
                foreach (MacroLink oMacroLink in oListToAdd)
                {
                    oMacroItem.Links.Add(oMacroLink);
                }
                foreach (MacroLink oMacroLink in oListToRemove)
                {
                    oMacroItem.Links.Remove(oMacroLink);
                }

            }
        }

        /// <summary>
        /// Macro links run first, inputs before outputs, and interlinks run last. All passes share
        /// the ObjectItems' connected flags, so when a macro link claims an input, a later
        /// interlink to the same input is removed. Reordering these calls changes which link wins.
        /// </summary>
        internal void MoveConnections()
        {
            pMoveMacroLinks(m_oListMacroInputs);
            pMoveMacroLinks(m_oListMacroOutputs);

            pMoveInterlinks();
        }

        /// <summary>
        /// Writes the current state of every macro item and interlink back to the XML, including
        /// removed and re-targeted ones. The rewiring shows up in the XML only if MoveConnections
        /// was called before this.
        /// </summary>
        internal void ApplyChanges()
        {
            foreach (MacroItem oMacroItem in m_oListMacroInputs)
            {
                oMacroItem.ModifyXmlNode();
            }

            foreach (MacroItem oMacroItem in m_oListMacroOutputs)
            {
                oMacroItem.ModifyXmlNode();
            }

            foreach (Interlink oInterlink in m_oListInterlinks)
            {
                oInterlink.ModifyXmlNode();
            }
        }
    }
}
