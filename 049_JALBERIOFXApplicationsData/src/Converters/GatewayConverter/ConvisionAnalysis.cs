/*
 * Holds the pieces that re-route connections once gateway objects have been replaced by new
 * application objects. ConvAppObjectProfile lists an object's input, output and attribute names
 * with zero-based positions, taken either from a live object or from XML. ConnectionsManager reads
 * macro references and interlinks from the macro configuration. MoveConnections then retargets
 * every link end on a gateway object to a new object of the same device, marking matched items as
 * connected so an input accepts only one link. ApplyChanges writes the result back, and conversion
 * warnings collect in the process-wide ConversionErrors list.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvAppObjectProfile
    {
        List<ConvObjectItem> m_oListIn = new List<ConvObjectItem>();
        List<ConvObjectItem> m_oListOut = new List<ConvObjectItem>();
        List<ConvObjectItem> m_oListAttrib = new List<ConvObjectItem>();

        /// <summary>
        /// Each item's index is its position in its own list: the third output gets index 2. The
        /// object must also be an IAppObject, or the cast throws.
        /// </summary>
        internal ConvAppObjectProfile(IGwObject oGwObject)
        {
            foreach (IInput oInput in ((IAppObject)oGwObject).Inputs)
                m_oListIn.Add(new ConvObjectItem(oInput.Name, m_oListIn.Count));

            foreach (IOutput oOutput in ((IAppObject)oGwObject).Outputs)
                m_oListOut.Add(new ConvObjectItem(oOutput.Name, m_oListOut.Count));

            foreach (IAttribute oAttribute in ((IAppObject)oGwObject).Attributes)
                m_oListAttrib.Add(new ConvObjectItem(oAttribute.Name, m_oListAttrib.Count));
        }

        /// <summary>
        /// InReferences is preferred over Inputs and OutReferences over Outputs, and each child
        /// element's name becomes an item name. An output counts as displayable when it has an
        /// IsDisplayable child, whatever that child contains.
        /// </summary>
        internal ConvAppObjectProfile(XmlNode oXmlNodeGwObject)
        {
            XmlNode oXmlNodeInputs = oXmlNodeGwObject.SelectSingleNode("InReferences");
            if (oXmlNodeInputs == null)
                oXmlNodeInputs = oXmlNodeGwObject.SelectSingleNode("Inputs");
            if (oXmlNodeInputs != null)
            {
                foreach (XmlNode oXmlNodeInput in oXmlNodeInputs.ChildNodes)
                    m_oListIn.Add(new ConvObjectItem(oXmlNodeInput.Name, m_oListIn.Count));
            }

            oXmlNodeInputs = oXmlNodeGwObject.SelectSingleNode("OutReferences");
            if (oXmlNodeInputs == null)
                oXmlNodeInputs = oXmlNodeGwObject.SelectSingleNode("Outputs");
            if (oXmlNodeInputs != null)
            {
                foreach (XmlNode oXmlNodeOutput in oXmlNodeInputs.ChildNodes)
                {
                    XmlNode oXmlNodeIsDisplayable = oXmlNodeOutput.SelectSingleNode("IsDisplayable");
                    bool bIsDisplayable = (oXmlNodeIsDisplayable != null) ? true : false;
                    m_oListOut.Add(new ConvObjectItem(oXmlNodeOutput.Name, m_oListOut.Count, bIsDisplayable));
                }
            }

            oXmlNodeInputs = oXmlNodeGwObject.SelectSingleNode("Attributes");
            if (oXmlNodeInputs != null)
            {
                foreach (XmlNode oXmlNodeAttr in oXmlNodeInputs.ChildNodes)
                    m_oListAttrib.Add(new ConvObjectItem(oXmlNodeAttr.Name, m_oListAttrib.Count));
            }
        }

        /// <summary>
        /// The exact name "Enable" is looked up as "Disable"; other spellings are not remapped,
        /// although the comparison after that ignores case. The first item that matches is
        /// returned, or null when none does.
        /// </summary>
        ConvObjectItem pFindItemByName(String strName, List<ConvObjectItem> oListObjectItems )
        {
            if (strName == "Enable")
                strName = "Disable";

            foreach (ConvObjectItem oObjectItem in oListObjectItems)
            {
                if (oObjectItem.Name.ToUpper() == strName.ToUpper())
                    return oObjectItem;
            }

            return null;
        }

        internal ConvObjectItem FindInput(String strName)
        {
            return pFindItemByName(strName, m_oListIn);
        }

        internal ConvObjectItem FindOutput(String strName)
        {
            return pFindItemByName(strName, m_oListOut);
        }

        internal ConvObjectItem FindAttrib(String strName)
        {
            return pFindItemByName(strName, m_oListAttrib);
        }

        /// <summary>
        /// The index is a list position, so GetInputName, GetOutputName and GetAttribName throw
        /// when it is out of range.
        /// </summary>
        internal String GetInputName(int nIndex)
        {
            return m_oListIn[nIndex].Name;
        }

        internal String GetOutputName(int nIndex)
        {
            return m_oListOut[nIndex].Name;
        }

        internal String GetAttribName(int nIndex)
        {
            return m_oListAttrib[nIndex].Name;
        }

        internal IEnumerable<ConvObjectItem> Attribs
        {
            get { return m_oListAttrib; }
        }

        internal IEnumerable<ConvObjectItem> Outputs
        {
            get { return m_oListOut; }
        }

        internal IEnumerable<ConvObjectItem> Inputs
        {
            get { return m_oListIn; }
        }
    }

    /// <summary>
    /// List of all ConvAppObjects
    /// </summary>
    internal class ConvAppObjects : IEnumerable<ConvAppObject>
    {
        List<ConvAppObject> m_oListAppObjects = new List<ConvAppObject>();

        internal void Add(ConvAppObject oAppObject)
        {
            m_oListAppObjects.Add(oAppObject);
        }

        /// <summary>
        /// RemoveXmlNode is called on every object passed in, even on one not held in this list;
        /// removing it from the list then has no effect.
        /// </summary>
        internal void Remove(List<ConvAppObject> oListAppObjects)
        {
            foreach (ConvAppObject oAppObject in oListAppObjects)
            {
                oAppObject.RemoveXmlNode();
                m_oListAppObjects.Remove(oAppObject);
            }
        }

        /// <summary>
        /// Each object receives the whole collection, so key remapping can see every sibling
        /// object.
        /// </summary>
        internal void RemapKeys()
        {
            foreach (ConvAppObject oAppObject in this)
                oAppObject.RemapKey(this);
        }

        /// <summary>
        /// Linear, case-sensitive search that returns the first match, or null when none is found.
        /// NameExists, by contrast, ignores case.
        /// </summary>
        internal ConvAppObject GetItem(String strGlobalKey)
        {
            foreach (ConvAppObject oAppObject in m_oListAppObjects)
            {
                if (oAppObject.GlobalKey == strGlobalKey)
                    return oAppObject;
            }

            return null;
        }

        internal ConvAppObject this[int nIndex]
        {
            get { return m_oListAppObjects[nIndex]; }

        }

        internal int Count
        {
            get { return m_oListAppObjects.Count; }
        }

        internal bool NameExists(String strUserName)
        {
            foreach (ConvAppObject oAppObject in m_oListAppObjects)
            {
                if (oAppObject.UserName.ToUpper() == strUserName.ToUpper())
                    return true;
            }

            return false;
        }

        public override string ToString()
        {
            return m_oListAppObjects.Count.ToString();
        }

        #region IEnumerable<ConvAppObject> Members

        public IEnumerator<ConvAppObject> GetEnumerator()
        {
            return m_oListAppObjects.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_oListAppObjects.GetEnumerator();
        }

        #endregion
    }
    
    /// <summary>
    /// Manage the macro links and the interlinks
    /// </summary>
    internal class ConnectionsManager
    {
        XmlDocument                 m_oXmlDocApd;
        ConvAppObjects              m_oAppObjects;
        List<ConvMacroItem>         m_oListMacroInputs = new List<ConvMacroItem>();
        List<ConvMacroItem>         m_oListMacroOutputs = new List<ConvMacroItem>();
        List<ConvInterlink>         m_oListInterlinks = new List<ConvInterlink>();

        /// <summary>
        /// Interlinks come from every O_Macro node, but macro references only from the first
        /// I_AppObject found. Each input reference is added together with its Fields children, all
        /// flattened into one input list. Output references add only their direct children.
        /// </summary>
        internal ConnectionsManager( XmlDocument oXmlDocApd, ConvAppObjects oAppObjects)
        {
            ConvMacroItem oConvMacroItem = null;
            XmlNode oXmlNodeItems = null;

            m_oXmlDocApd = oXmlDocApd;
            m_oAppObjects = oAppObjects;

            XmlNodeList oXmlNodeItemsList = m_oXmlDocApd.SelectNodes("Configuration/AppObjects/O_Macro/I_Configuration/Connections/Item");
            foreach (XmlNode oXmlNodeItem in oXmlNodeItemsList)
            {
                ConvInterlink oLink = new ConvInterlink(oXmlNodeItem, m_oAppObjects);
                m_oListInterlinks.Add(oLink);
            }

            oXmlNodeItems = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_AppObject/InReferences");
            if (oXmlNodeItems != null)
            {
                foreach (XmlNode oXmlNodeItem in oXmlNodeItems.ChildNodes)
                {
                    oConvMacroItem = new ConvMacroItem(oXmlNodeItem, eDirection.Input, m_oAppObjects);
                    m_oListMacroInputs.Add(oConvMacroItem);

                    XmlNode oXmlNodeFieldsList = oXmlNodeItem.SelectSingleNode("Fields");
                    if (oXmlNodeFieldsList != null)
                    {
                        foreach (XmlNode oXmlNodeField in oXmlNodeFieldsList)
                        {
                            oConvMacroItem = new ConvMacroItem(oXmlNodeField, eDirection.Input, m_oAppObjects);
                            m_oListMacroInputs.Add(oConvMacroItem);
                        }
                    }
                }
            }

            oXmlNodeItems = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_AppObject/OutReferences");
            if (oXmlNodeItems != null)
            {
                foreach (XmlNode oXmlNodeItem in oXmlNodeItems.ChildNodes)
                {
                    oConvMacroItem = new ConvMacroItem(oXmlNodeItem, eDirection.Output, m_oAppObjects);
                    m_oListMacroOutputs.Add(oConvMacroItem);
                }
            }
       }

        /// <summary>
        /// Each end of a link marked ToBeMoved is handled separately. The device's user name plus
        /// the one character after it are cut from the item name: with device "Dev1", "Dev1.Temp"
        /// becomes "Temp". That name is then searched among the device's new objects, and the first
        /// match takes the link. The target end is still processed even when the source end has
        /// already been removed.
        /// </summary>
        void pMoveInterlinks()
        {
            ConvGwDevice oGwDevice = null;
            ConvGwObject oGwObject = null;
            bool bLinkDone = false;
            String strMessage = null;
            String strName;

            foreach (ConvInterlink oLink in m_oListInterlinks)
            {
                // Reset before each end is checked, so an end that fails to move is reported on
                // its own.
                bLinkDone = false;

                if (oLink.ToBeMoved)
                {
                    if (oLink.SourceObject.IsGateway)
                    {
                        oGwObject = (ConvGwObject)oLink.SourceObject;
                        oGwDevice = ConvUtility.GetDeviceFromObjectItem(oGwObject, oLink.SourceItem, out strName);
                        Check.Assert(oGwDevice != null, "pMoveInterlinks() - Can't retrieve Gateway Device");

                        foreach (ConvAppObject oAppObject in oGwDevice.NewAppObjects)
                        {
                            strName = oLink.SourceItem.Substring(oGwDevice.UserName.Length + 1);
                            ConvObjectItem oObjItem = oAppObject.Profile.FindOutput(strName);

                            // Outputs may feed several links, so a match is taken here without
                            // checking whether it is already connected.
                            if (oObjItem != null)
                            {
                                oObjItem.SetConnected();
                                oLink.SourceObject = oAppObject;
                                oLink.SourceSubIndex = oObjItem.Index;
                                bLinkDone = true;
                                break;
                            }
                        }

                        if (bLinkDone == false)
                        {
                            oLink.SetRemoved();
                            strMessage = "Link \"" + oLink.ToString() + "\" has been removed";
                            ConversionErrors.GetInstance().Add(new ConversionError(ConvErrorLevel.Warning, strMessage));
                        }
                    }

                    if (oLink.TargetObject.IsGateway)
                    {
                        oGwObject = (ConvGwObject)oLink.TargetObject;
                        oGwDevice = ConvUtility.GetDeviceFromObjectItem(oGwObject, oLink.TargetItem, out strName);
                        Check.Assert(oGwDevice != null, "pMoveInterlinks() - Can't retrieve Gateway Device");
                        bLinkDone = false;

                        foreach (ConvAppObject oAppObject in oGwDevice.NewAppObjects)
                        {
                            strName = oLink.TargetItem.Substring(oGwDevice.UserName.Length + 1);
                            ConvObjectItem oObjItem = oAppObject.Profile.FindInput(strName);
                            if (oObjItem != null)
                            {
                                // Each input takes only one link. A second link to an already
                                // connected input is dropped and reported as removed.
                                if (oObjItem.IsConnected)
                                {
                                    oLink.SetRemoved();
                                    break;
                                }
                                oObjItem.SetConnected();
                                oLink.TargetObject = oAppObject;
                                oLink.TargetSubIndex = oObjItem.Index;
                                bLinkDone = true;
                                break;
                            }
                        }

                        if (bLinkDone == false)
                        {
                            oLink.SetRemoved();
                            strMessage = "Link \"" + oLink.ToString() + "\" has been removed";
                            ConversionErrors.GetInstance().Add(new ConversionError(ConvErrorLevel.Warning, strMessage));
                        }
                    }
                }
            }
        }
    
        /// <summary>
        /// For each macro link on a gateway object the old link is always removed, and at most one
        /// replacement is added, pointing at the first new object that has the named item. Its
        /// continuations move across with it. An input that is already connected refuses the link.
        /// Additions and removals are staged rather than made while Links is being enumerated.
        /// </summary>
        void pMoveMacroLinks( List<ConvMacroItem> oListMacroItems)
        {
            String strMessage = null;
            ConvAppObject oConvAppObject = null;
            ConvGwObject oConvGwObject = null;

            foreach (ConvMacroItem oConvMacroItem in oListMacroItems)
            {
                List<ConvMacroLink> oListToBeRemoved = new List<ConvMacroLink>();
                List<ConvMacroLink> oListToBeAdded = new List<ConvMacroLink>();
                foreach (ConvMacroLink oLink in oConvMacroItem.Links)
                {
                    bool bLinkDone = false;

                    oConvAppObject = oLink.AppObject;

                    if (oConvAppObject.IsGateway)
                    {
                        oConvGwObject = (ConvGwObject)oConvAppObject;
                        String strName;

                        ConvGwDevice oGwDevice = ConvUtility.GetDeviceFromObjectItem(oConvGwObject, oLink.ItemName, out strName);
                        Check.Assert(oGwDevice != null, "pMoveMacroLinks() - Can't retrieve Gateway Device");

                        // The old link is queued once, whether or not a new object matches.
                        oListToBeRemoved.Add(oLink);
                        foreach (ConvAppObject oAppObject in oGwDevice.NewAppObjects)
                        {
                            if (oConvMacroItem.Direction == eDirection.Input)
                            {
                                ConvObjectItem oObjItem = oAppObject.Profile.FindInput(strName);
                                if (oObjItem == null)
                                    continue;

                                if(oObjItem.IsConnected)
                                {
                                    oLink.SetRemoved();
                                    break;
                                }
                                oObjItem.SetConnected();
                                bLinkDone = true;
                                ConvMacroLink oNewLink = new ConvMacroLink(oConvMacroItem, oAppObject, oObjItem.Name);
                                oConvMacroItem.MoveContinuations(oLink, oNewLink);
                                oListToBeAdded.Add(oNewLink);
                                break;
                            }
                            else
                            {
                                ConvObjectItem oObjItem = oAppObject.Profile.FindOutput(strName);
                                if (oObjItem != null)
                                {
                                    oObjItem.SetConnected();
                                    bLinkDone = true;
                                    ConvMacroLink oNewLink = new ConvMacroLink(oConvMacroItem, oAppObject, oObjItem.Name);
                                    oConvMacroItem.MoveContinuations(oLink, oNewLink);
                                    oListToBeAdded.Add(oNewLink);
                                    break;
                                }
                            }
                        }

                        // This branch also covers an input refused because it was already
                        // connected, so that case is reported too.
                        if (bLinkDone == false)
                        {
                            strMessage = "Link from MacroItem \"" + oConvMacroItem.Name
                                            + "\" to \"" + oLink.ItemName
                                            + "\" of object \"" + oLink.AppObject.UserName
                                            + "\" has been removed";
                            ConversionErrors.GetInstance().Add(new ConversionError(ConvErrorLevel.Warning, strMessage));
                        }
                    }
                }
                // Replacements are appended before old links are removed. An unmatched link
                // therefore just disappears from the item after its warning.
                foreach (ConvMacroLink link in oListToBeAdded)
                    oConvMacroItem.Links.Add(link);

                foreach (ConvMacroLink link in oListToBeRemoved)
                    oConvMacroItem.Links.Remove(link);
            }
        }

        /// <summary>
        /// Order matters for the one-link-per-input rule. Whatever is moved first claims an input,
        /// and macro inputs go before macro outputs and interlinks.
        /// </summary>
        internal void MoveConnections()
        {
            pMoveMacroLinks(m_oListMacroInputs);
            pMoveMacroLinks(m_oListMacroOutputs);
            pMoveInterlinks();
        }

        /// <summary>
        /// Call after MoveConnections, so the XML receives the moved targets; every macro item and
        /// interlink is written, including removed ones.
        /// </summary>
        internal void ApplyChanges()
        {
            foreach (ConvMacroItem oMacroItem in m_oListMacroInputs)
                oMacroItem.ModifyXmlNode();

            foreach (ConvMacroItem oMacroItem in m_oListMacroOutputs)
                oMacroItem.ModifyXmlNode();

            foreach (ConvInterlink oInterlink in m_oListInterlinks)
                oInterlink.ModifyXmlNode();
        }
    }

    internal class ConversionError
    {
        String m_strDescription;
        ConvErrorLevel m_eLevel;

        internal ConversionError(ConvErrorLevel eLevel, String strDescription)
        {
            m_eLevel = eLevel;
            m_strDescription = strDescription;
        }

        public override string ToString()
        {
            return m_strDescription;
        }

        public String Description
        {
            get { return m_strDescription; }
        }

        public ConvErrorLevel ErrorLevel
        {
            get { return m_eLevel; }
        }
    }

    /// <summary>
    /// One shared instance, created on first use, collects messages from the whole conversion.
    /// Entries accumulate until Clear is called, so a new run should clear it first.
    /// </summary>
    internal class ConversionErrors
    {
        static ConversionErrors ms_oInstance;
        internal static ConversionErrors GetInstance()
        {
            if (ms_oInstance == null)
                ms_oInstance = new ConversionErrors();

            return ms_oInstance;
        }
        List<ConversionError> m_oListErrors = new List<ConversionError>();

        ConversionErrors()
        { }

        internal void Clear()
        {
            m_oListErrors.Clear();
        }

        internal void Add(ConversionError oConvError)
        {
            m_oListErrors.Add(oConvError);
        }

        /// <summary>
        /// ConvErrorLevel.All counts every entry; any other level counts exact matches only. With
        /// two warnings and one entry of another level, All gives 3 and Warning gives 2.
        /// </summary>
        internal int ErrorsCount(ConvErrorLevel eLevel)
        {
            int nErrors = 0;
            foreach (ConversionError oError in m_oListErrors)
            {
                if ((eLevel == ConvErrorLevel.All) || (oError.ErrorLevel == eLevel))
                    ++nErrors;
            }

            return nErrors;
        }

        /// <summary>
        /// One line per matching entry, in the order they were added, each ending with a newline.
        /// The result is an empty string when nothing matches.
        /// </summary>
        internal String GetDescription(ConvErrorLevel eLevel)
        {
            StringBuilder oSb = new StringBuilder();

            foreach (ConversionError oError in m_oListErrors)
            {
                if ((eLevel == ConvErrorLevel.All) || (eLevel == oError.ErrorLevel))
                    oSb.AppendLine(oError.Description);
            }

            return oSb.ToString();
        }
    }
}
