/*
 * Produces the full XML element for an application element in three steps. A header element comes
 * from ApdAppElementHeaderSerializer, a "Profile" child from ApdNativeObjectProfileSerializer,
 * and, for ICanvasElement instances, a graphic-information child from ApdGraphicInfosSerializer.
 * Each step sits in a protected virtual method, so a subclass can replace one part while Serialize
 * keeps the order header, profile, graphics. A null header becomes an XmlException that names the
 * element's key and user name.
 */
using System.Xml;

using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Drawing;


namespace JALBERIO.FX.Applications.Data.Serializers
{
    public class ApdAppElementSerializer
    {
        protected const string XML_ELEM_APPELEMENT_DEFAULT = "AppObject";
        protected const string XML_ELEM_APPELEMENT_PROFILE = "Profile";

        protected string m_sAppElementName;

        /// <summary>
        /// m_sAppElementName is handed to the header serializer, so it decides the name of the root
        /// element Serialize returns.
        /// </summary>
        public ApdAppElementSerializer(string defaultName)
        {
            m_sAppElementName = defaultName;
        }

        public ApdAppElementSerializer() : this(XML_ELEM_APPELEMENT_DEFAULT)
        {
        }

        public virtual XmlElement Serialize(XmlDocument destDoc, IApplicationElement oAppElement)
        {
            // Build Node
            XmlElement oAppObj = InnerSerializeHeader(destDoc, oAppElement);

            // An overridden InnerSerializeHeader may return null. This turns that into a
            // descriptive XmlException before any child is appended.
            if (oAppObj == null)
            {
                throw new XmlException("ApdAppElementSerializer::unable to build the XML node corresponding to Element: " + oAppElement.Key + " ( " + oAppElement.UserName + " )");
            }

            // Profiles Node (Logical, Graphic & Physical)
            XmlElement oApdProfileSerializer = InnerSerializeProfile(destDoc, oAppElement);
            // The profile is appended before any graphic information, so it comes first among the
            // children added here.
            XmlUtility.AppendNode(destDoc, oAppObj, oApdProfileSerializer);

            // Elements that are not ICanvasElement get no graphic-information child.
            if (oAppElement is ICanvasElement)
            {
                ICanvasElement oGraphicElement = (ICanvasElement)oAppElement;
                if (oGraphicElement != null)
                {
                    XmlElement oApdGraphicInfosElement = InnerSerializeGraphicInfos(destDoc, oGraphicElement);
                    XmlUtility.AppendNode(destDoc, oAppObj, oApdGraphicInfosElement);
                }
            }

            return oAppObj;
        }

        // Methods: Inner serialization       
        protected virtual XmlElement InnerSerializeHeader(XmlDocument destDoc, IApplicationElement oAppElement)
        {
            // A new header serializer is made on each call. Only the element name carries over
            // from this instance.
            ApdAppElementHeaderSerializer oApdAppElementSerializer = new ApdAppElementHeaderSerializer(m_sAppElementName);
            return oApdAppElementSerializer.Serialize(destDoc,oAppElement);
        }

        protected virtual XmlElement InnerSerializeProfile(XmlDocument destDoc, IApplicationElement oAppElement)
        {            
            // The profile element is always named "Profile", whatever m_sAppElementName is.
            ApdProfileSerializer oApdProfileSerializer = new ApdNativeObjectProfileSerializer(XML_ELEM_APPELEMENT_PROFILE);
            return oApdProfileSerializer.Serialize(destDoc,oAppElement);
        }

        protected virtual XmlElement InnerSerializeGraphicInfos(XmlDocument destDoc, ICanvasElement oGraphicElement)
        {
            ApdGraphicInfosSerializer oGraphicInfosSerializer = new ApdGraphicInfosSerializer();
            return oGraphicInfosSerializer.Serialize(destDoc, oGraphicElement);
        }
    }
}
