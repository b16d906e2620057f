/*
 * Builds the common header element for an application element: a new element named by
 * m_sAppElementName with Key, UserName and SwId attributes. It adds ExecOrderWeight when the
 * element is an IAppObject, and DevKey and GwObjID when it is an IGwObject. The element is
 * returned without being attached to destDoc. ApdAppElementSerializer uses it for the header step,
 * and ApdApplicationHeaderSerializer derives from it.
 */
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    public class ApdAppElementHeaderSerializer
    {
        protected const string XML_ELEM_APPELEMENT_DEFAULT = "AppObject";
        protected const string XML_ATTR_APPELEMENT_USERNAME = "UserName";
        protected const string XML_ATTR_APPELEMENT_KEY = "Key";
        protected const string XML_ATTR_APPELEMENT_DESCRIPTION = "Description";        
        protected const string XML_ATTR_APPELEMENT_EXEC_ORDER = "ExecOrderWeight";
        protected const string XML_ATTR_APPELEMENT_SWID = "SwId";

        /// <summary>
        /// The name of the element Serialize creates. It is set once by the constructor and
        /// defaults to "AppObject".
        /// </summary>
        protected string m_sAppElementName;

        public ApdAppElementHeaderSerializer() : this(XML_ELEM_APPELEMENT_DEFAULT) { }
        public ApdAppElementHeaderSerializer(string defaultName)
        {
            m_sAppElementName = defaultName;
        }

        public virtual System.Xml.XmlElement Serialize(System.Xml.XmlDocument destDoc, IApplicationElement oAppElement)
        {        
            // Build Node
            System.Xml.XmlElement oAppObj;            

            // Create application element
            int swid = -1;
            oAppObj = destDoc.CreateElement(m_sAppElementName);
            XmlUtility.AddAttribute(destDoc, oAppObj, XML_ATTR_APPELEMENT_KEY, oAppElement.Key);
            XmlUtility.AddAttribute(destDoc, oAppObj, XML_ATTR_APPELEMENT_USERNAME, oAppElement.UserName);   
            // The SwId attribute below is written from the original SwID string, so a non-numeric
            // value is kept exactly as given.
            int.TryParse(oAppElement.SwID, out swid);
            XmlUtility.AddAttribute(destDoc, oAppObj, XML_ATTR_APPELEMENT_SWID, oAppElement.SwID);   

            // Exec Order
            IAppObject oExecObject = oAppElement as IAppObject;
            // The two casts are independent. An element that implements both IAppObject and
            // IGwObject gets both sets of extra attributes.
            if (oExecObject != null)
            {
                // The weight is formatted with ToString() under the current culture.
                XmlUtility.AddAttribute(destDoc, oAppObj, XML_ATTR_APPELEMENT_EXEC_ORDER, oExecObject.ExecOrderWeight.ToString());
            }

            // Gateway object
            IGwObject oGwObject = oAppElement as IGwObject;
            if (oGwObject != null)
            {
                XmlUtility.AddAttribute(destDoc, oAppObj, "DevKey", oGwObject.GatewayDeviceKey);
                XmlUtility.AddAttribute(destDoc, oAppObj, "GwObjID", oGwObject.GwObjectID.ToString());
            }

            return oAppObj;
        }
    }
}
