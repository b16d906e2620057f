/*
 * Represents one gateway device at a numeric address and classifies it by its uppercased device
 * name into a type and subtype. It also records every user name that refers to it. It keeps two
 * sets of app objects: old ones, reached through OldAppObjects, and new gateway objects built by
 * BuildNewGwObjects. To build them, it passes this device's XML through the gateway plug-in
 * manager and turns each returned Gateway node into a GwObject with an attached profile. Each new
 * object is placed at an offset from the first old object's position and added both to this
 * device's new list and to the shared AppObjects collection, so BuildNewGwObjects needs at least
 * one old object.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Diagnostics;

namespace JALBERIO.FX.GatewayConverter
{
    class GwDevice
    {
        internal const string K_TYPE_SYS91  = "Sys91";
        internal const string K_TYPE_N2OPEN = "N2Open";
        internal const string K_SUBTYPE_DX  = "DX";
        internal const string K_SUBTYPE_TC  = "TC";

        /// <summary>
        /// Per object already built, BuildNewGwObjects adds these steps to the first old object's X
        /// and Y.
        /// </summary>
        private const int K_X_OFFSET = 100;
        private const int K_Y_OFFSET = 300;

        private int         m_nAddress                = 0;
        private string      m_strKey                  = null;
        private string      m_strType                 = null;
        private string      m_strSubType              = null;
        private string      m_strUserName             = null;
        private string      m_strDeviceName           = null;
        private AppObjects  m_oOldGwObjects           = new AppObjects();
		private AppObjects  m_oNewGwObjects           = new AppObjects();
        private IGwPoints   m_oGwPoints               = null;

        private string      m_strXmlGwObjects         = null;

        private List<string> m_oListUserNames = new List<string>();

        internal GwDevice(int    nAddress,
                          string strDeviceName,
                          string strUserName)
        {
            m_nAddress   = nAddress;
            // A fresh GUID per instance, so the key differs on every run and is not derived from
            // the address.
            m_strKey     = Guid.NewGuid().ToString();

            m_strUserName = strUserName;
            // The first user name also goes into the list that HasUserName searches.
            m_oListUserNames.Add(strUserName);

            // The stored name is uppercased, and the switch below tests the stored name, so for
            // example "dx-9100" matches "DX-9100".
            m_strDeviceName = strDeviceName.ToUpper();
            switch (m_strDeviceName)
            {
                case "DX-9100":
                    m_strType = K_TYPE_SYS91;
                    m_strSubType = K_SUBTYPE_DX;
                    break;
                case "TC-9100":
                    m_strType = K_TYPE_SYS91;
                    m_strSubType = K_SUBTYPE_TC;
                    break;
                case "N2OPEN_DEVICE":
                    m_strType = K_TYPE_N2OPEN;
                    m_strSubType = "";
                    break;
                // For an unknown name, Type and SubType stay null; Debug.Assert reports only in
                // debug builds.
                default:
                    Debug.Assert(false, "Unknown Device Name: \"" + strDeviceName + "\"");
                    break;
            }
        }

        internal int Address
        {
            get
            {
                return m_nAddress;
            }
        }

        internal string Key
        {
            get
            {
                return m_strKey;
            }
        }

        internal string Type
        {
            get
            {
                return m_strType;
            }
        }

        internal string SubType
        {
            get
            {
                return m_strSubType;
            }
        }

        internal string UserName
        {
            get
            {
                return m_strUserName;
            }
        }

        internal  IGwPoints GwPoints
        {
            get
            {
                return m_oGwPoints;
            }
            set
            {
                m_oGwPoints = value;
            }
        }

        internal AppObjects OldAppObjects
        {
            get
            {
                return m_oOldGwObjects;
            }
        }

        internal AppObjects NewAppObjects
        {
            get
            {
                return m_oNewGwObjects;
            }
        }

        internal string DeviceName
        {
            get
            {
                return m_strDeviceName;
            }
        }

        internal void BuildNewGwObjects(AppObjects oAppObjects)
        {
            // Each call replaces the new list, but objects added to oAppObjects by an earlier call
            // remain there.
            m_oNewGwObjects = new AppObjects();
			m_strXmlGwObjects = pGetGwObjectsXmlStream();
            XmlDocument oXmlDocGwObjects = new XmlDocument();
            oXmlDocGwObjects.LoadXml(m_strXmlGwObjects);
            XmlNodeList oXmlNodeList = oXmlDocGwObjects.SelectNodes(@"GatewayObjects/Gateway");
            foreach (XmlNode oXmlNode in oXmlNodeList)
            {
                // Example: first old object at "120.5", "40" and two objects already built gives X
                // = 120 + 200 = 320 and Y = 40 + 600 = 640.
                int nX = pGetIntegerPart(OldAppObjects[0].Xpos);
                int nY = pGetIntegerPart(OldAppObjects[0].Ypos);
                nX += (K_X_OFFSET * m_oNewGwObjects.Count);
                nY += (K_Y_OFFSET * m_oNewGwObjects.Count);
                GwObject oGwObject = new GwObject(oAppObjects, UserName, nX.ToString(), nY.ToString());
                AppObjectProfile oAppObjProfile = new AppObjectProfile(oXmlNode);
                oGwObject.AttachProfile(oAppObjProfile);
                m_oNewGwObjects.Add(oGwObject);
                // Set after adding, so IDs are 1-based: the first object gets 1.
                oGwObject.GwObjID = m_oNewGwObjects.Count;
                oAppObjects.Add(oGwObject);
            }
        }

        internal void AddUserName(string strUserName)
        {
            if (HasUserName(strUserName)) return;
            m_oListUserNames.Add(strUserName);
        }

        internal bool HasUserName(string strUserName)
        {
            foreach (string strTempUserName in m_oListUserNames)
            {
                // Comparison ignores case by uppercasing both sides; a null strUserName throws.
                if (strTempUserName.ToUpper() == strUserName.ToUpper()) return true;
            }
            return false;
        }

        /// <summary>
        /// Accepts '.' or ',' as the decimal separator and truncates toward zero, e.g. "12.7" gives
        /// 12 and "-3,9" gives -3; an empty or non-numeric integer part throws FormatException.
        /// </summary>
        private int pGetIntegerPart(string strNumber)
        {
            strNumber = strNumber.Replace('.', ',');
            int nCommaPos = strNumber.IndexOf(',');
            string strIntegerPart = strNumber;
            if (nCommaPos != -1) strIntegerPart = strNumber.Substring(0, nCommaPos);
            return int.Parse(strIntegerPart);
        }

        /// <summary>
        /// Builds the point XML for this device, runs it through the plug-in manager using global
        /// settings, and returns the Gateway/GatewayObjects subtree that BuildNewGwObjects reads;
        /// if that node is absent, the OuterXml access throws.
        /// </summary>
        private string pGetGwObjectsXmlStream()
        {
            XmlDocument oXmlDocument = new XmlDocument();
            JALBERIO.FX.UI.Gateway.GWPlugInManager oGWPlugIn = new
                JALBERIO.FX.UI.Gateway.GWPlugInManager(Globals.XmlDBPath,
                                                  Globals.MeasureSystem,
                                                  Globals.MasterDeviceName,
                                                  (string)(Globals.MasterDeviceFirmwareVersion));
            string strXmlPoints = XmlBuilder.BuildDeviceXmlStream(this);
            string strXmlGwObjects =
                oGWPlugIn.BuildXmlStreamForFxBuilder(strXmlPoints).OuterXml;
            oXmlDocument.LoadXml(strXmlGwObjects);
            XmlNode oDdcGwObjsNode = oXmlDocument.SelectSingleNode(
                @"Gateway/GatewayObjects");
            return (oDdcGwObjsNode.OuterXml);
        }

        /// <summary>
        /// Gives text such as "Name {Address=5}".
        /// </summary>
        public override string ToString()
        {
            return m_strUserName + " {Address=" + m_nAddress.ToString() + "}";
        }
    }
}
