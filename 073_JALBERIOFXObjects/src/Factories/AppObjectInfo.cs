/*
 * Describes one object definition on disk, found by its software ID. The constructor works out the
 * object's folder under the configured objects path and the paths of its icon and XML file. When
 * the XML file exists, it also reads two flags from the file's Attributes element. Callers then
 * read the full definition through GetXPathNavigator or the older GetXmlDocument, which reopen the
 * file on every call. If the XML file is missing, both flags stay false and both readers throw
 * when called.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.XPath;
using JALBERIO.Common;


namespace JALBERIO.FX.Objects.Factories
{
    /// <summary>
    /// Internal helper class for the ObjectFactory classes
    /// </summary>
    public class AppObjectInfo
    {
        #region Internal constants
        private const string XML_ELEM_OBJ_ATTS = "Attributes";
        private const string XML_ATT_DEVICE_DEPENDENT = "DeviceDependent";
        private const string XML_ATT_SUPP_REFRIGERANT = "SupportedRefrigerant";
        #endregion

        #region private members
        string m_SwId;
        bool m_isHwObject;
        bool m_isDevDependentObject;
        string m_objectFile;
        string m_ObjectIconFile;
        #endregion

        #region constructur
        public AppObjectInfo(string swId)
        {
            m_SwId = swId;

            // Set the name of the folder where all files are stored
            string sObjFilesPath = Path.Combine(DBConnections.GetInstance().ObjectsPath, swId);

            // Example: for swId "X", both files sit in folder X under ObjectsPath, named X.ico and
            // X.xml.
            m_ObjectIconFile = Path.Combine(sObjFilesPath, swId + ".ico");
            m_objectFile = Path.Combine(sObjFilesPath, swId + ".xml");


            if (File.Exists(m_objectFile))
            {
                XmlDocument oObjectXmlDocument = new XmlDocument();
                // With no resolver, external resources referenced by the file are not fetched.
                oObjectXmlDocument.XmlResolver = null;
                oObjectXmlDocument.Load(m_objectFile);
                pLoadInfos(oObjectXmlDocument);
            }
        }
        #endregion


        public string ObjectFile
        {
            get { return m_objectFile; }
        }

        public bool IsDevDependentObject
        {
            get { return m_isDevDependentObject; }
        }

        public bool IsHwObject
        {
            get { return m_isHwObject; }
        }

        public string SwId
        {
            get { return m_SwId; }
        }

        public string ObjectIconFile
        {
            get { return m_ObjectIconFile; }   
        }

        public XPathNavigator GetXPathNavigator()
        {
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.XmlResolver = null;
            // DTDs are parsed, but with the resolver set to null no external DTD or entity is
            // loaded.
            settings.DtdProcessing = DtdProcessing.Parse;
            XPathDocument xpathDoc;
            using (XmlReader reader = XmlReader.Create(m_objectFile, settings))
            {
                xpathDoc = new XPathDocument(reader);
            }
            XPathNavigator nav = xpathDoc.CreateNavigator();
            return nav;
        }


        [Obsolete("Use XPathNavigator GetXPathNavigator()")]
        public XmlDocument GetXmlDocument()
        {
            XmlDocument oXmlDocument = new XmlDocument();
            oXmlDocument.XmlResolver = null;
            oXmlDocument.Load(m_objectFile);
            return oXmlDocument;
        }

        /// <summary>
        /// Looks only at direct children of the root's Attributes element. A child whose element
        /// name starts with "Channel" marks the object as hardware related. A child carrying a
        /// DeviceDependent XML attribute marks it device dependent, whatever that attribute's
        /// value. Flags are only ever set here, never cleared.
        /// </summary>
        private void pLoadInfos(XmlDocument oObjectXmlDocument)
        {
            XmlNode xmlAttributes = oObjectXmlDocument.DocumentElement.SelectSingleNode(XML_ELEM_OBJ_ATTS);
            if (xmlAttributes != null)
            {
                foreach (XmlNode xNode in xmlAttributes.ChildNodes)
                {
                    // Checks if it is an hw relevant object
                    if (xNode.Name.StartsWith("Channel"))
                    {
                        m_isHwObject = true;
                    }
                    // Non-element children such as comments or text have a null Attributes
                    // collection and are skipped.
                    if (xNode.Attributes == null)
                    {
                        continue;
                    }
                    foreach (XmlAttribute xAtt in xNode.Attributes)
                    {
                        if (xAtt.Name == XML_ATT_DEVICE_DEPENDENT)
                        {
                            m_isDevDependentObject = true;
                        }
                    }
                }
            }
        }
    }
}
