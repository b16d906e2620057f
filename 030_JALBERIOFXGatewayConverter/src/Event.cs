/*
 * Wraps one XML event entry whose ItemKey attribute refers to an object output. It rewrites that
 * key when a converted gateway object takes over the output, and deletes the entry when no new
 * object has the output. The constructor parses the key and resolves its target. ItemKey is
 * computed anew on each read, so UpdateXmlNode writes whatever GlobalKey the new or matched object
 * has at the moment it is called. Index comes from the owning EventsManager.
 */
using System;
using System.Xml;

namespace JALBERIO.FX.GatewayConverter
{
    internal class Event
    {
        private EventsManager m_oEventsManager;
        private XmlNode m_oXmlNode = null;
        private GwObject m_oOldGwObject = null;
        private GwObject m_oNewGwObject = null;
        private ObjectItem m_oOutput = null;
        private String m_strItemKey = null;
        private bool m_bDeleted = false;
        private AppObject m_oAppObject = null;
        private String m_strOutputName = null;

        /// <summary>
        /// Keys that do not start with "D1/" keep all link fields null, so ItemKey hands back the
        /// original string unchanged.
        /// </summary>
        internal Event(XmlNode oXmlNode, GwDevices oGwDevices, EventsManager oEventsManager, AppObjects oAppObjects)
        {
            m_oEventsManager = oEventsManager;
            m_oXmlNode = oXmlNode;
            m_strItemKey = oXmlNode.Attributes["ItemKey"].Value;
            String strItemKey = m_strItemKey;

            if (strItemKey.StartsWith("D1/"))
            {
                // The object key runs from index 3 to the next separator, whether that is a slash
                // or a backslash. For example "D1/12\ROU\X" gives "12". If there is no separator,
                // the object key runs to the end of the string.
                int nIndex = strItemKey.Replace('/', '\\').IndexOf('\\', 3);
                if (nIndex < 0) nIndex = strItemKey.Length;
                String strObjectKey = strItemKey.Substring(3, nIndex - 3);
                // For "D1/12\ROU\X", the marker starts at 5, so the output name begins at 10 and
                // is "X". If the marker is absent, IndexOf gives -1 and the substring starts at
                // index 4.
                nIndex = strItemKey.Replace('/', '\\').IndexOf("\\ROU\\");
                String strOutputName = strItemKey.Substring(nIndex + 5);
                // First the key is checked against the old gateway objects. Only when none matches
                // is the list of ordinary app objects scanned for the same GlobalKey.
                m_oOldGwObject = (GwObject)oGwDevices.GetOldGatewayObject(strObjectKey);
                if (m_oOldGwObject != null)
                {
                    // Get the device linked to this output
                    GwDevice oGwDevice = Utility.GetDeviceFromObjectItem(m_oOldGwObject, strOutputName, out strOutputName);

                    // Find out which new object will replace the old one
                    if (oGwDevice != null)
                    foreach (AppObject oNewGwObject in oGwDevice.NewAppObjects)
                    {
                        m_oOutput = oNewGwObject.Profile.FindOutput(strOutputName);
                        if (m_oOutput != null)
                        {
                            m_oNewGwObject = (GwObject)oNewGwObject;
                            break;
                        }
                    }
                    // This branch also runs when no device is found for the output, because the
                    // loop is then skipped. The XML node is removed at once during construction.
                    if (m_oOutput == null)
                    {
                        // Leaf trend
                        DeleteXmlNode();
                    }
                }
                else
                {
                    // Does it match an AppObject
                    foreach (AppObject oAppObject in oAppObjects)
                    {
                        if (oAppObject.GlobalKey == strObjectKey)
                        {
                            m_oAppObject = oAppObject;
                            // The rest of the key after the object key is kept, separator
                            // included. For "D1/7\ROU\Y" it is "\ROU\Y", so ItemKey only swaps the
                            // object key.
                            m_strOutputName = strItemKey.Substring(3+strObjectKey.Length);
                            break;
                        }
                    }
                }
            }
        }

        // Read-only properties
        internal bool IsLinkedToGwObjectOutput
        {
            get
            {
                return (m_oOldGwObject != null);
            }
        }

        public bool IsLinkedToAppObjectOutput
        {
            get
            {
                return (m_oAppObject != null);
            }
        }
       
        internal String ItemKey
        {
            get
            {
                if (IsLinkedToGwObjectOutput)
                {
                    // The rebuilt key always uses backslashes around ROU and the output name from
                    // the new profile.
                    return "D1/" + m_oNewGwObject.GlobalKey + "\\ROU\\" + m_oOutput.Name;
                }
                else if (IsLinkedToAppObjectOutput)
                {
                    return "D1/" + m_oAppObject.GlobalKey + m_strOutputName;
                }
                else
                {
                    return m_strItemKey;
                }
            }
        }

        internal bool Deleted
        {
            get
            {
                return m_bDeleted;
            }
        }

        /// <summary>
        /// The position is looked up from the manager on each read, so it follows any reordering
        /// the manager does.
        /// </summary>
        internal int Index
        {
            get
            {
                return m_oEventsManager.GetEventIndex(this);
            }
        }

        // Public Methods
        internal void DeleteXmlNode()
        {
            // The node reference is cleared after removal. UpdateXmlNode and a second
            // DeleteXmlNode need the node, so neither may be called on a deleted event.
            m_bDeleted = true;
            m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
            m_oXmlNode = null;
        }

        internal void UpdateXmlNode()
        {
            // Overwrites the attribute in place with the key computed now. Calling it after keys
            // are remapped writes the remapped key.
            m_oXmlNode.Attributes["ItemKey"].Value = ItemKey;
        }

        public override string ToString()
        {
            return m_strItemKey;
        }
    }
}
