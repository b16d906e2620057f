/*
 * Converts one I/O module's XML between two layouts, both through an IomDevice kept in
 * m_oIomDevice. BuildXmlStreamForFxBuilder reads an IomDev root with UserName, SubType and
 * N2Address and objects under IomObjects, and writes Iom/IomDev with Name and Type and objects
 * under IomObjs. XmlSaveForFxBuilder reads that second layout and writes the first, taking the
 * address from its argument. Both use pLoad to find the element, pLoadObjects to fill the device's
 * lists and pSaveObjects to write them. Each call replaces the device.
 */
using System;
using System.Xml;
using JALBERIO.FX.Devices.Iom;

namespace JALBERIO.FX.UI.Iom
{
    /// <summary>
    /// The IOM plug-in's work on one I/O module for the FX Builder: the module as the application
    /// (.apd) stores it, IomDev with its IomObjects and IomInternalObjects, becomes the FX Builder's
    /// Iom/IomDev and back, at the N2 address FX Builder gives it.
    /// </summary>
    public class IomPlugInManager
    {
        /// <summary>
        /// The linked objects sit under IomObjects in the module layout and under IomObjs in the
        /// other one. IomInternalObjects has the same name in both.
        /// </summary>
        private const string NODE_XML_IOM = "Iom";
        private const string NODE_XML_DEV = "IomDev";
        private const string NODE_XML_OBJS = "IomObjs";
        private const string NODE_XML_IOM_OBJECTS = "IomObjects";
        private const string NODE_XML_IOM_OBJ = "IomObj";
        private const string NODE_XML_IOM_INTERNAL_OBJECTS = "IomInternalObjects";
        private const string NODE_XML_IOM_INTERNAL_OBJECT = "IomInternalObj";

        /// <summary>
        /// The device name is UserName in the module layout and Name in the other one. The model is
        /// SubType in the first and Type in the second.
        /// </summary>
        private const string ATTRIBUTE_KEY = "Key";
        private const string ATTRIBUTE_NAME = "Name";
        private const string ATTRIBUTE_USER_NAME = "UserName";
        private const string ATTRIBUTE_TYPE = "Type";
        private const string ATTRIBUTE_SUB_TYPE = "SubType";
        private const string ATTRIBUTE_FW_VERSION = "FwVersion";
        private const string ATTRIBUTE_APPLICATION_ID = "ApplicationID";
        private const string ATTRIBUTE_N2_ADDRESS = "N2Address";
        private const string ATTRIBUTE_IOM_OBJ_ID = "IomObjID";
        private const string ATTRIBUTE_EXTENDED_KEY = "ExtendedKey";
        private const string ATTRIBUTE_SWID = "SwID";
        private const string ATTRIBUTE_CHANNEL = "Channel";
        private const string ATTRIBUTE_LINKED = "Linked";
        private const string ATTRIBUTE_ISONCANVAS = "IsOnCanvas";
        private const string ATTRIBUTE_ISDISPLAYABLE = "IsDisplayable";

        private string m_strDbPath;
        private string m_strMeasureSystem;
        private string m_strMasterDeviceName;
        private string m_strMasterDeviceFwVersion;
        private IomDevice m_oIomDevice;

        public IomPlugInManager(string strDbPath, string strMeasureSystem, string strMasterDeviceName, string strMasterDeviceFwVersion)
        {
            m_strDbPath = strDbPath;
            m_strMeasureSystem = strMeasureSystem;
            m_strMasterDeviceName = strMasterDeviceName;
            m_strMasterDeviceFwVersion = strMasterDeviceFwVersion;
        }

        /// <summary>
        /// Null until one of the two conversion methods has run. After that it holds the device of
        /// the last call.
        /// </summary>
        public IomDevice IomDevice
        {
            get { return m_oIomDevice; }
        }

        /// <summary>
        /// From the APD node of the module (IomDev) to the FX Builder's XML (Iom/IomDev).
        /// </summary>
        public string BuildXmlStreamForFxBuilder(string strXmlIomDevice)
        {
            // The path is relative to the document, so the root element itself must be IomDev.
            XmlElement oIomDev = pLoad(strXmlIomDevice, NODE_XML_DEV);
            // Convert.ToInt32 throws FormatException when N2Address is missing (empty string) or
            // not numeric.
            m_oIomDevice = new IomDevice(oIomDev.GetAttribute(ATTRIBUTE_KEY), oIomDev.GetAttribute(ATTRIBUTE_USER_NAME),
                oIomDev.GetAttribute(ATTRIBUTE_SUB_TYPE), oIomDev.GetAttribute(ATTRIBUTE_FW_VERSION),
                oIomDev.GetAttribute(ATTRIBUTE_APPLICATION_ID), Convert.ToInt32(oIomDev.GetAttribute(ATTRIBUTE_N2_ADDRESS)));
            // The device was just created with empty lists, so the objects are loaded exactly
            // once.
            pLoadObjects(oIomDev, NODE_XML_IOM_OBJECTS);

            XmlDocument oResult = new XmlDocument();
            // The output is an Iom root with one IomDev child.
            XmlElement oDev = (XmlElement)oResult.AppendChild(oResult.CreateElement(NODE_XML_IOM)).AppendChild(oResult.CreateElement(NODE_XML_DEV));
            oDev.SetAttribute(ATTRIBUTE_NAME, m_oIomDevice.Name);
            oDev.SetAttribute(ATTRIBUTE_KEY, m_oIomDevice.Key);
            oDev.SetAttribute(ATTRIBUTE_TYPE, m_oIomDevice.ModelName);
            oDev.SetAttribute(ATTRIBUTE_FW_VERSION, m_oIomDevice.FwVersion);
            oDev.SetAttribute(ATTRIBUTE_APPLICATION_ID, m_oIomDevice.ApplicationId);
            oDev.SetAttribute(ATTRIBUTE_N2_ADDRESS, m_oIomDevice.Address.ToString());
            // The objects are written after the device attributes, under IomObjs.
            pSaveObjects(oDev, NODE_XML_OBJS);
            return oResult.OuterXml;
        }

        /// <summary>
        /// From the FX Builder's XML (Iom/IomDev) to the APD node of the module at the given address.
        /// </summary>
        public string XmlSaveForFxBuilder(string strXmlIomDevice, int nAddress)
        {
            // Here the root must be Iom, with an IomDev child.
            XmlElement oIomDev = pLoad(strXmlIomDevice, NODE_XML_IOM + "/" + NODE_XML_DEV);
            // nAddress replaces any N2Address in the input. For example, input N2Address 5 with
            // nAddress 12 writes 12.
            m_oIomDevice = new IomDevice(oIomDev.GetAttribute(ATTRIBUTE_KEY), oIomDev.GetAttribute(ATTRIBUTE_NAME),
                oIomDev.GetAttribute(ATTRIBUTE_TYPE), oIomDev.GetAttribute(ATTRIBUTE_FW_VERSION),
                oIomDev.GetAttribute(ATTRIBUTE_APPLICATION_ID), nAddress);
            pLoadObjects(oIomDev, NODE_XML_OBJS);

            XmlDocument oResult = new XmlDocument();
            // In this direction IomDev itself is the output root.
            XmlElement oDev = (XmlElement)oResult.AppendChild(oResult.CreateElement(NODE_XML_DEV));
            oDev.SetAttribute(ATTRIBUTE_KEY, m_oIomDevice.Key);
            oDev.SetAttribute(ATTRIBUTE_SUB_TYPE, m_oIomDevice.ModelName);
            oDev.SetAttribute(ATTRIBUTE_APPLICATION_ID, m_oIomDevice.ApplicationId);
            oDev.SetAttribute(ATTRIBUTE_FW_VERSION, m_oIomDevice.FwVersion);
            oDev.SetAttribute(ATTRIBUTE_USER_NAME, m_oIomDevice.Name);
            oDev.SetAttribute(ATTRIBUTE_N2_ADDRESS, m_oIomDevice.Address.ToString());
            pSaveObjects(oDev, NODE_XML_IOM_OBJECTS);
            return oResult.OuterXml;
        }

        /// <summary>
        /// Shared by both conversions. A null XmlResolver stops external resources from being
        /// resolved while loading. Malformed XML throws from LoadXml, and a path that matches
        /// nothing throws an XmlException that names the path.
        /// </summary>
        private static XmlElement pLoad(string strXml, string strPath)
        {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.XmlResolver = null;
            oXmlDoc.LoadXml(strXml);
            XmlElement oElement = oXmlDoc.SelectSingleNode(strPath) as XmlElement;
            if (oElement == null)
                throw new XmlException("The IOM device has no " + strPath + " node");
            return oElement;
        }

        /// <summary>
        /// The linked objects (IomObj) and the objects running on the channels (IomInternalObj).
        /// </summary>
        private void pLoadObjects(XmlElement oIomDev, string strObjectsNode)
        {
            // The linked objects are read under the node the caller names. A missing IomObjID
            // throws FormatException, as N2Address does.
            foreach (XmlElement oObj in oIomDev.SelectNodes(strObjectsNode + "/" + NODE_XML_IOM_OBJ))
            {
                m_oIomDevice.LinkedObjects.Add(new IomPointAttribute(Convert.ToInt32(oObj.GetAttribute(ATTRIBUTE_IOM_OBJ_ID)),
                    oObj.GetAttribute(ATTRIBUTE_EXTENDED_KEY)));
            }
            // The internal objects are always read from IomInternalObjects, whatever
            // strObjectsNode is.
            foreach (XmlElement oObj in oIomDev.SelectNodes(NODE_XML_IOM_INTERNAL_OBJECTS + "/" + NODE_XML_IOM_INTERNAL_OBJECT))
            {
                IomPoint oPoint = new IomPoint(oObj.GetAttribute(ATTRIBUTE_KEY), oObj.GetAttribute(ATTRIBUTE_SWID),
                    oObj.GetAttribute(ATTRIBUTE_CHANNEL), oObj.GetAttribute(ATTRIBUTE_EXTENDED_KEY));
                // Only the text "1" counts as true. A missing attribute or any other text gives
                // false, even though IomPoint starts these flags at true. For example,
                // Linked="true" reads as false.
                oPoint.Linked = oObj.GetAttribute(ATTRIBUTE_LINKED) == "1";
                oPoint.IsOnCanvas = oObj.GetAttribute(ATTRIBUTE_ISONCANVAS) == "1";
                oPoint.IsDisplayable = oObj.GetAttribute(ATTRIBUTE_ISDISPLAYABLE) == "1";
                // The point's Name comes from SwID plus Channel, for example "AI" and "3" give
                // "AI3". Name is not written back.
                m_oIomDevice.InternalObjects.Add(oPoint);
            }
        }

        /// <summary>
        /// Writes into oDev's own document. Both containers are always appended, even when empty,
        /// so a later read gets empty lists.
        /// </summary>
        private void pSaveObjects(XmlElement oDev, string strObjectsNode)
        {
            XmlDocument oXmlDoc = oDev.OwnerDocument;
            XmlElement oObjs = (XmlElement)oDev.AppendChild(oXmlDoc.CreateElement(strObjectsNode));
            foreach (IomPointAttribute oLinked in m_oIomDevice.LinkedObjects)
            {
                XmlElement oObj = (XmlElement)oObjs.AppendChild(oXmlDoc.CreateElement(NODE_XML_IOM_OBJ));
                // Only the id and the extended key of a linked object are written.
                oObj.SetAttribute(ATTRIBUTE_IOM_OBJ_ID, oLinked.IomObjId.ToString());
                oObj.SetAttribute(ATTRIBUTE_EXTENDED_KEY, oLinked.ExtendedKey);
            }
            XmlElement oInternals = (XmlElement)oDev.AppendChild(oXmlDoc.CreateElement(NODE_XML_IOM_INTERNAL_OBJECTS));
            foreach (IomPoint oPoint in m_oIomDevice.InternalObjects)
            {
                XmlElement oObj = (XmlElement)oInternals.AppendChild(oXmlDoc.CreateElement(NODE_XML_IOM_INTERNAL_OBJECT));
                oObj.SetAttribute(ATTRIBUTE_KEY, oPoint.Key);
                oObj.SetAttribute(ATTRIBUTE_SWID, oPoint.SwId);
                oObj.SetAttribute(ATTRIBUTE_CHANNEL, oPoint.Channel);
                // The flags are written as "1" or "0", which matches the == "1" test in
                // pLoadObjects, so they survive a round trip.
                oObj.SetAttribute(ATTRIBUTE_LINKED, oPoint.Linked ? "1" : "0");
                oObj.SetAttribute(ATTRIBUTE_ISONCANVAS, oPoint.IsOnCanvas ? "1" : "0");
                oObj.SetAttribute(ATTRIBUTE_ISDISPLAYABLE, oPoint.IsDisplayable ? "1" : "0");
                // The point's Name, Value and object type are not written.
                oObj.SetAttribute(ATTRIBUTE_EXTENDED_KEY, oPoint.ExtendedKey);
            }
        }
    }
}
