using System;
using System.Collections.Generic;
using System.Xml;

using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// References and type IDs of the application points, read from the point lists the host
    /// hands over: every child element of a list carries the Key, Reference and Type attributes.
    /// Device points share the key space of the application points.
    /// </summary>
    public class CompileDictionary : ICompilingDictionary
    {
        private const string K_KEY_ATTR = "Key";
        private const string K_REFERENCE_ATTR = "Reference";
        private const string K_TYPE_ATTR = "Type";

        private Dictionary<string, string[]> m_innerDictionary;

        public CompileDictionary(XmlNode appPointsXml)
            : this(appPointsXml, null)
        {
        }

        public CompileDictionary(XmlNode appPointsXml, XmlNode devicePointsXml)
        {
            m_innerDictionary = new Dictionary<string, string[]>();
            pAddPoints(appPointsXml);
            pAddPoints(devicePointsXml);
        }

        /// <summary>
        /// The stream is the XML of one point list; an empty stream gives an empty dictionary.
        /// </summary>
        public CompileDictionary(string appPointsStream)
            : this(pLoadStream(appPointsStream))
        {
        }

        /// <summary>
        /// Type ID of the point, or "" for an unknown key.
        /// </summary>
        public string GetItemType(string key)
        {
            string[] values = pGetValues(key);
            return values != null ? values[1] : "";
        }

        /// <summary>
        /// Hex reference of the point, or "" for an unknown key.
        /// </summary>
        public string GetReference(string key)
        {
            string[] values = pGetValues(key);
            return values != null ? values[0] : "";
        }

        #region ICompilingDictionary Members

        public string GetDeviceLevelReference(string Key)
        {
            return GetReference(Key);
        }

        public string GetApplicationReference(string Key)
        {
            return GetReference(Key);
        }

        /// <summary>
        /// The point lists number no structs or arrays of their own.
        /// </summary>
        public short StructCounter
        {
            get { return 0; }
        }

        public short ArrayCounter
        {
            get { return 0; }
        }

        #endregion

        private string[] pGetValues(string key)
        {
            string[] values = null;
            if (key != null)
                m_innerDictionary.TryGetValue(key, out values);
            return values;
        }

        private void pAddPoints(XmlNode pointsXml)
        {
            if (pointsXml == null)
                return;

            foreach (XmlNode node in pointsXml.ChildNodes)
            {
                if (node.NodeType != XmlNodeType.Element)
                    continue;

                // A point without one of the three attributes throws here.
                string key = node.Attributes[K_KEY_ATTR].Value;
                string reference = node.Attributes[K_REFERENCE_ATTR].Value;
                string type = node.Attributes[K_TYPE_ATTR].Value;
                m_innerDictionary.Add(key, new string[] { reference, type });
            }
        }

        private static XmlNode pLoadStream(string pointsStream)
        {
            if (String.IsNullOrEmpty(pointsStream))
                return null;

            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(pointsStream);
            return doc.DocumentElement;
        }
    }
}
