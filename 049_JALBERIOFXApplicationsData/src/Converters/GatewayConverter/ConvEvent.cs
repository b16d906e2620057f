/*
 * Wraps one Configuration/Events/Event node and parses its ItemKey to find what the event refers
 * to. If the name after "D1/" is an old gateway object, the event is moved to whichever new
 * application object of that object's device has an output with the same name. When no such output
 * exists, the node is deleted right away in the constructor. If the name instead matches an
 * application object's global key, the rest of the key is kept as a suffix. ItemKey rebuilds the
 * key from the new target, UpdateXmlNode writes it back, and Index asks the shared manager for the
 * event's position among surviving events.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Utilities;
using System;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvEvent
    {
        XmlNode m_oXmlNode;
        ConvGwObject m_oOldGwObject = null;
        ConvGwObject m_oNewGwObject = null;
        ConvObjectItem m_oOutput = null;
        ConvAppObject m_oAppObject = null;
        String m_strOutputName;
        String m_strItemKey;
        bool m_bDeleted = false;
        ConvEventsManager m_oEventsManager;

        internal ConvEvent(XmlNode oXmlNode, ConvGwDevices oGwDevices, ConvEventsManager oEventsManager, ConvAppObjects oAppObjects)
        {
            m_oEventsManager = oEventsManager;

            m_oXmlNode = oXmlNode;
            // The ItemKey attribute is required; a missing attribute makes construction throw.
            m_strItemKey = oXmlNode.Attributes["ItemKey"].Value;

            String strTemp = m_strItemKey;
            // The expected form is "D1/<object>\...\ROU\<output>", with either slash kind after
            // the object name. A key without a separator has its object name run to the end; in
            // one without "\ROU\" the output name is the whole key less its first 4 characters.
            if (strTemp.StartsWith("D1/"))
            {
                // Worked example for "D1/Obj1\ROU\Out": the first backslash at or after index 3 is
                // at 7, so the object name is Substring(3, 4) = "Obj1". "\ROU\" then starts at 7,
                // and the output name is Substring(12) = "Out".
                int nPos = strTemp.Replace('/', '\\').IndexOf('\\', 3);
                if (nPos < 0) nPos = strTemp.Length;
                String strObjectName = strTemp.Substring(3, nPos - 3);
                nPos = strTemp.Replace('/', '\\').IndexOf("\\ROU\\");
                String strOutputName = strTemp.Substring(nPos + 5);

                m_oOldGwObject = (ConvGwObject)oGwDevices.GetOldGatewayObject(strObjectName);
                if (m_oOldGwObject != null)
                {
                    // The call replaces strOutputName through its out parameter, and that returned
                    // name is what the output search below uses.
                    ConvGwDevice oModifiedDevice = ConvUtility.GetDeviceFromObjectItem(m_oOldGwObject, strOutputName, out strOutputName);
                    // A null device skips the search entirely, so m_oOutput stays null and the
                    // event is deleted below.
                    if (oModifiedDevice != null)
                    foreach (ConvAppObject oNewAppObject in oModifiedDevice.NewAppObjects)
                    {
                        m_oOutput = oNewAppObject.Profile.FindOutput(strOutputName);
                        if (m_oOutput != null)
                        {
                            // The first new application object with a matching output wins, and
                            // the loop stops there.
                            m_oNewGwObject = (ConvGwObject)oNewAppObject;
                            break;
                        }
                    }

                    // m_oOldGwObject stays set after this deletion, so IsLinkedToGwObjectOutput
                    // remains true for a deleted event; callers must also check Deleted.
                    if (m_oOutput == null)
                    {
                        DeleteXmlNode();
                        return;
                    }
                }
                else
                {
                    // we have perhaps a key of an app object
                    foreach (ConvAppObject oObject in oAppObjects)
                    {
                        if (oObject.GlobalKey == strObjectName)
                        {
                            m_oAppObject = oObject;
                            // The suffix keeps everything after the object name, separator
                            // included. For "D1/App1\ROU\Out" it is "\ROU\Out", which ItemKey puts
                            // back after the global key.
                            m_strOutputName = strTemp.Substring(3 + strObjectName.Length);
                            break;
                        }
                    }
                }
            }
        }

        internal bool IsLinkedToGwObjectOutput
        {
            get { return (m_oOldGwObject != null); }
        }

        internal bool IsLinkedToAppObjectOutput
        {
            get { return (m_oAppObject != null); }
        }

        /// <summary>
        /// The gateway form is always written with backslashes and "\ROU\", whichever separator the
        /// original key used. Keys that matched neither case come back unchanged.
        /// </summary>
        internal String ItemKey
        {
            get
            {
                if (IsLinkedToGwObjectOutput)
                {
                    return "D1/" + m_oNewGwObject.GlobalKey + @"\ROU\" + m_oOutput.Name;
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
            get { return m_bDeleted; }
        }

        /// <summary>
        /// Zero-based position among non-deleted events in document order; see GetEventIndex for
        /// the counting.
        /// </summary>
        internal int Index
        {
            get
            {
                return m_oEventsManager.GetEventIndex(this);
            }
        }

        /// <summary>
        /// Requires the node to still have a parent. Afterwards the node reference is null, so
        /// UpdateXmlNode must not be called again, and a second DeleteXmlNode would fail.
        /// </summary>
        internal void DeleteXmlNode()
        {
            m_bDeleted = true;
            m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
            m_oXmlNode = null;
        }

        internal void UpdateXmlNode()
        {
            m_oXmlNode.Attributes["ItemKey"].Value = this.ItemKey;
        }

        public override string ToString()
        {
            return m_strItemKey;
        }
    }
}
