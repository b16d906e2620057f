/*
 * Represents one application object in the gateway converter. It holds the object's position, a
 * user name made unique within its collection, and an index from which the one-based global key is
 * derived. It also holds an attached profile, a removal flag reserved for gateway objects and,
 * when parsed, its XML node. The index starts as the collection's count at construction, and
 * RemapKey later resets it to the object's position while keeping the previous key in
 * OldGlobalKey.
 */
using System;
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;


namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvAppObject
    {
        protected bool m_bIsGwObject;
        protected int m_nObjectIndex;
        protected string m_strXpos;
        protected string m_strYpos;
        protected string m_strUserName;
        protected ConvAppObjectProfile m_oAppObjectProfile;
        protected bool m_bToBeRemoved;
        protected XmlNode m_oXmlNode;
        private string m_strOldGlobalKey;


        /// <summary>
        /// Parse constructor
        /// </summary>
        /// <param name="oAppObjects"></param>
        /// <param name="oXmlNode"></param>
        internal ConvAppObject(ConvAppObjects oAppObjects, XmlNode oXmlNode)
        {
            // The index is the collection's count at the time of construction; the name is then
            // made unique against the objects already present.
            m_nObjectIndex = oAppObjects.Count;
            m_oXmlNode = oXmlNode;

            string strName = oXmlNode.SelectSingleNode("UserName").InnerText;
            m_strXpos = oXmlNode.SelectSingleNode("X_Position").InnerText;
            m_strYpos = oXmlNode.SelectSingleNode("Y_Position").InnerText;

            m_strUserName = pCalculateAppObjectUniqueName(strName, oAppObjects);
        }


        /// <summary>
        /// Insert constructor
        /// </summary>
        /// <param name="oAppObjects"></param>
        /// <param name="strUserName"></param>
        /// <param name="strXpos"></param>
        /// <param name="strYpos"></param>
        internal ConvAppObject(ConvAppObjects oAppObjects, string strUserName, string strXpos, string strYpos)
        {
            // Objects made by this constructor have no XML node, so RemoveXmlNode is only
            // meaningful for parsed objects.
            m_nObjectIndex = oAppObjects.Count;
            m_strXpos = strXpos;
            m_strYpos = strYpos;

            m_strUserName = pCalculateAppObjectUniqueName(strUserName, oAppObjects);
        }


        internal int Index
        {
            get { return m_nObjectIndex; }
        }


        internal string GlobalKey
        {
            // The key is one-based: index 0 gives "O1", index 4 gives "O5".
            get { return "O" + (m_nObjectIndex + 1); }
        }


        internal string UserName
        {
            get { return m_strUserName; }
        }

        internal string Xpos
        {
            get { return m_strXpos; }
        }


        internal string Ypos
        {
            get { return m_strYpos; }
        }


        internal ConvAppObjectProfile Profile
        {
            get { return m_oAppObjectProfile; }
        }


        internal bool IsGateway
        {
            get { return m_bIsGwObject; }
        }


        internal bool ToBeRemoved
        {
            get { return m_bToBeRemoved; }
            set
            {
                // Setting the flag requires the object to be a gateway object, enforced by a
                // contract assertion.
                JALBERIO.Utilities.DesignByContract.Check.Assert(this.IsGateway, "Only Gateway Objects must be removed");
                m_bToBeRemoved = value;
            }
        }


        internal string OldGlobalKey
        {
            get { return m_strOldGlobalKey; }
        }



        internal void AttachProfile(ConvAppObjectProfile oAppObjectProfile)
        {
            m_oAppObjectProfile = oAppObjectProfile;
        }


        internal void RemapKey(ConvAppObjects oAppObjects)
        {
            // The old key is saved before the index changes. For example, an object at index 4
            // ("O5") found third in the collection becomes index 2 ("O3"), with OldGlobalKey "O5".
            m_strOldGlobalKey = GlobalKey;

            int nParse = 0;
            foreach (ConvAppObject oConvAppObject in oAppObjects)
            {
                // Matching uses reference equality; if the object is not in the collection, its
                // index is left unchanged.
                if (oConvAppObject == this)
                {
                    m_nObjectIndex = nParse;
                    break;
                }
                nParse++;
            }
        }


        internal void RemoveXmlNode()
        {
            m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
        }


        /// <summary>
        /// Appends an increasing counter until the name is free: if "Valve" and "Valve1" exist, the
        /// result is "Valve2".
        /// </summary>
        private string pCalculateAppObjectUniqueName(string strName, ConvAppObjects oAppObjects)
        {
            string strUniqueName = strName;
            int width = 0;
            while (oAppObjects.NameExists(strUniqueName))
            {
                width++;
                strUniqueName = strName + width.ToString();
            }
            return strUniqueName;
        }


        public override string ToString()
        {
            // Formats as the user name followed by the key, such as "Valve {O3}".
            return UserName + " {" + GlobalKey + "}";
        }
    }
}
