/*
 * Holds one trend entry of the configuration and its ItemKey attribute. When the old gateway
 * object it refers to is replaced, the key is rebuilt to point at the new object's matching
 * output. If no new object offers that output, the entry is deleted. Keys may also point at
 * ordinary app objects; then only the object key part changes. The key is rebuilt on every read,
 * and Index asks the owning TrendsManager.
 */
using System;
using System.Xml;

namespace JALBERIO.FX.GatewayConverter
{
    class Trend
    {
        private XmlNode m_oXmlNode = null;
        private GwObject m_oOldGwObject = null;
        private GwObject m_oNewGwObject = null;
        private ObjectItem m_oOutput = null;
        private String m_strItemKey = null;
        private bool m_bDeleted = false;
        private TrendsManager m_oTrendManager = null;
        private String m_strOutputName = null;
        private AppObject m_oAppObject = null;

        internal Trend(XmlNode oXmlNode, GwDevices oGwDevices, TrendsManager oTrendManager, AppObjects oAppObjects)
        {
            m_oTrendManager = oTrendManager;
            m_oXmlNode = oXmlNode;
            m_strItemKey = oXmlNode.Attributes["ItemKey"].Value;
            String strItemKey = m_strItemKey;
            
            // Only keys starting with "D1/" are parsed; any other key is written back unchanged.
            if (strItemKey.StartsWith("D1/"))
            {
                // The object key lies between "D1/" and the next separator. A key with no
                // separator has its object key run to the end of the string.
                int nIndex = strItemKey.Replace('/', '\\').IndexOf('\\', 3);
                if (nIndex < 0) nIndex = strItemKey.Length;
                String strObjectKey = strItemKey.Substring(3, nIndex - 3);              
                // Slashes are normalised to backslashes before the search, so "D1/5/ROU/Z" also
                // yields "Z" starting at offset 5 + 5 = 10.
                nIndex = strItemKey.Replace('/', '\\').IndexOf("\\ROU\\");
                String strOutputName = strItemKey.Substring(nIndex+5);
                // A null result means the key does not name an old gateway object. The ordinary
                // app objects are then searched for a matching GlobalKey.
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
                    // The entry is removed from the XML during construction, and Deleted reports
                    // true from then on.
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
                            // The tail after the object key is kept with its separator and
                            // appended unchanged when the key is rebuilt.
                            m_strOutputName = strItemKey.Substring(3 + strObjectKey.Length);
                            break;
                        }
                    }
                }
            }
        }

        // Read-only properties
        public bool IsLinkedToGwObjectOutput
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

        public String ItemKey
        {
            get
            {
                if (IsLinkedToGwObjectOutput)
                {
                    // Uses the GlobalKey of the new object at the time of reading, so calling this
                    // after keys are remapped gives the final key.
                    return "D1/" + m_oNewGwObject.GlobalKey + "\\ROU\\" + m_oOutput.Name;
                }
                else if (IsLinkedToAppObjectOutput)
                {
                    return "D1/" + m_oAppObject.GlobalKey+m_strOutputName;
                }
                else
                {
                    return m_strItemKey;
                }
            }
        }

        public int Index
        {
            get
            {
                return m_oTrendManager.GetTrendIndex(this);
            }
        }

        public bool Deleted
        {
            get
            {
                return m_bDeleted;
            }
        }

        // Public Methods
        internal void DeleteXmlNode()
        {
            // A deleted trend holds no node afterwards, so UpdateXmlNode must be called only on
            // trends where Deleted is false.
            m_bDeleted = true;
            m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
            m_oXmlNode = null;
        }

        internal void UpdateXmlNode()
        {
            m_oXmlNode.Attributes["ItemKey"].Value = ItemKey;
        }
    }
}
