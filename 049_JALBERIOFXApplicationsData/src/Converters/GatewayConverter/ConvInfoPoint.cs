/*
 * Wraps one XML node whose AMKey attribute refers to a gateway output, an application object
 * output, a trend or an event. It rewrites that reference after the conversion has replaced
 * objects and renumbered trends and events. The constructor classifies the key by its prefix and
 * resolves the target. ItemKey rebuilds the key from the target's current key or index, and
 * UpdateXmlNode writes it back. A gateway reference whose output has no counterpart on the new
 * objects is removed from the document at once and marked Deleted.
 */
using System;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    class ConvInfoPoint
    {
        #region Private members
        private XmlNode m_oXmlNode;

        private ConvGwObject m_oOldGwObject;
        private ConvGwObject m_oNewGwObject;

        private ConvAppObject m_oAppObject;
        private ConvObjectItem m_oOutput;

        private string m_strItemKey;
        private bool m_bDeleted;

        private ConvTrend m_oTrend;
        private ConvEvent m_oEvent;

        private string m_strOutputName;
        #endregion

        #region Constructor
        internal ConvInfoPoint(XmlNode oXmlNode, ConvGwDevices oGwDevices, ConvTrendsManager oTrendsManager, ConvEventsManager oEventsManager, ConvAppObjects oAppObjects)
        {
            m_oXmlNode = oXmlNode;
            m_strItemKey = oXmlNode.Attributes["AMKey"].Value;
            string strAlarmManagerItemKey = m_strItemKey;

            // The three prefixes start with different letters, so at most one branch applies. For
            // "D1/AHU\ROU\OUT1", slashes become backslashes only for the searches. The separator
            // after position 3 is at 6, which gives object key "AHU", and the text after "\ROU\"
            // gives "OUT1".
            if (strAlarmManagerItemKey.StartsWith("D1/"))
            {
                int nIndex = strAlarmManagerItemKey.Replace('/', '\\').IndexOf('\\', 3);
                // When there is no further separator, the object key runs to the end of the
                // string.
                if (nIndex < 0) nIndex = strAlarmManagerItemKey.Length;
                string strObjKey = strAlarmManagerItemKey.Substring(3, nIndex - 3);

                nIndex = strAlarmManagerItemKey.Replace('/', '\\').IndexOf("\\ROU\\");
                string strItemKeyPart = strAlarmManagerItemKey.Substring(nIndex + 5);

                m_oOldGwObject = (ConvGwObject)oGwDevices.GetOldGatewayObject(strObjKey);
                if (m_oOldGwObject != null)
                {
                    // The device returned here, together with the item part it hands back, decides
                    // the search: each new object of that device is tried in turn, and the first
                    // match wins.
                    ConvGwDevice oGwDevice = ConvUtility.GetDeviceFromObjectItem(m_oOldGwObject, strItemKeyPart, out strItemKeyPart);

                    if (oGwDevice != null)
                    foreach (ConvAppObject oNewGwObj in oGwDevice.NewAppObjects)
                    {
                        m_oOutput = oNewGwObj.Profile.FindOutput(strItemKeyPart);
                        if (m_oOutput != null)
                        {
                            m_oNewGwObject = (ConvGwObject)oNewGwObj;
                            break;
                        }
                    }

                    // This is also reached when no device is returned, because m_oOutput then
                    // stays null.
                    if (m_oOutput == null)
                        DeleteXmlNode();
                }
                else
                {
                    foreach (ConvAppObject oOldObj in oAppObjects)
                    {
                        if (oOldObj.GlobalKey == strObjKey)
                        {
                            m_oAppObject = oOldObj;
                            // Keeps everything after the object key, separator included (for
                            // example "\ROU\OUT1"), so ItemKey can append it to the object's
                            // current key.
                            m_strOutputName = strAlarmManagerItemKey.Substring(3 + strObjKey.Length);
                            break;
                        }
                    }
                }
            }
            if (strAlarmManagerItemKey.StartsWith("TR"))
            {
                m_oTrend = oTrendsManager.GetTrendByKey(strAlarmManagerItemKey);
            }

            if (strAlarmManagerItemKey.StartsWith("E"))
            {
                bool bIsNum = true;
                string strRight = strAlarmManagerItemKey.Substring(1);
                char[] aCharacters = strRight.ToCharArray();
                foreach (char ch in aCharacters)
                {
                    if (!Char.IsDigit(ch))
                    {
                        bIsNum = false;
                        break;
                    }
                }

                // "E12" gives the zero-based index 11; a key with any non-digit after the E links
                // to no event.
                if (bIsNum)
                {
                    int nIndex = int.Parse(strRight);
                    nIndex--;
                    m_oEvent = oEventsManager.GetEvent(nIndex);
                }
            }
        }
        #endregion

        #region Properties
        internal ConvTrend LinkedTrend
        {
            get { return m_oTrend; }
        }

        internal ConvEvent LinkedEvent
        {
            get { return m_oEvent; }
        }

        public bool IsLinkedToEvent
        {
            get { return m_oEvent != null; }
        }

        public bool IsLinkedToTrend
        {
            get { return m_oTrend != null; }
        }

        public bool IsLinkedToGwObjectOutput
        {
            get
            {
                return m_oOldGwObject != null;
            }
        }

        public bool IsLinkedToAppObjectOutput
        {
            get { return m_oAppObject != null; }
        }

        /// <summary>
        /// Targets are checked in priority order. A trend key "TR3\Value" whose trend now has Index
        /// 1 becomes "TR2\Value". An event with Index 4 becomes "E5". A key with no resolved target
        /// is returned unchanged.
        /// </summary>
        public string ItemKey
        {
            get
            {
                int nIndex = 0;
                if (IsLinkedToGwObjectOutput)
                {
                    return "D1/" + m_oNewGwObject.GlobalKey + "\\ROU\\" + m_oOutput.Name;
                }
                if (IsLinkedToAppObjectOutput)
                {
                    return "D1/" + m_oAppObject.GlobalKey + m_strOutputName;
                }
                if (IsLinkedToTrend)
                {
                    string strSuffix = "";
                    int nIndexSepartor = m_strItemKey.IndexOf("\\");
                    if (nIndexSepartor != -1)
                        strSuffix = m_strItemKey.Substring(nIndexSepartor);

                    nIndex = (this.LinkedTrend.Index + 1);
                    return "TR" + nIndex.ToString() + strSuffix;
                }
                if (IsLinkedToEvent)
                {
                    nIndex = (this.LinkedEvent.Index + 1);
                    return "E" + nIndex.ToString();
                }

                return m_strItemKey;
            }
        }

        public bool Deleted 
        {
            get { return m_bDeleted; }
        }
        #endregion

        #region Methods
        internal void UpdateXmlNode()
        {
            m_oXmlNode.Attributes["AMKey"].Value = ItemKey; //GENERATED after the changes


            // The Key attribute stays zero-based while AMKey is one-based, so Index 4 gives AMKey
            // "E5" and Key "EV4".
            if (this.IsLinkedToEvent)
            {
                int nEvntIndex = LinkedEvent.Index;
                string strKey = "EV" + nEvntIndex;
                m_oXmlNode.Attributes["Key"].Value = strKey;
            }
        }

        /// <summary>
        /// Afterwards the node reference is null, so UpdateXmlNode must not be called on a point
        /// that is Deleted.
        /// </summary>
        internal void DeleteXmlNode()
        {
            m_bDeleted = true;
            m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
            m_oXmlNode = null;
        }

        public override string ToString()
        {
            return m_strItemKey;
        }
        #endregion
    }
}
