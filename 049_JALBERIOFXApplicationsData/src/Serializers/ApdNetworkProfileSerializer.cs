/*
 * Writes an application container as one flat root element of ApPoint children: all inputs first,
 * then all outputs, with no group elements and no attributes. Each item is written by
 * ApdApplicationItemSerializer, whatever its direction or kind.
 */
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    public class ApdNetworkProfileSerializer : ApdProfileSerializer
    {
        protected const string XML_ELEM_APPPROFILE_ITEM = "ApPoint";
        /// <summary>
        /// This hides the base constant only for code that names it inside this class; the base
        /// constructors still resolve their own "Profile".
        /// </summary>
        protected new const string XML_ELEM_PROFILE_DEFAULT = "ApplicationProfile";

        /// <summary>
        /// Chains implicitly to the base parameterless constructor, so the root name is "Profile",
        /// not "ApplicationProfile".
        /// </summary>
        public ApdNetworkProfileSerializer()
        {

        }

        public ApdNetworkProfileSerializer(string defaultName)
            : base(defaultName)
        {

        }

        /// <summary>
        /// This is a new overload taking IContainerElement, not an override of the base Serialize.
        /// Unlike the base, it returns the root even when it has no children.
        /// </summary>
        public System.Xml.XmlElement Serialize(System.Xml.XmlDocument destDoc, IContainerElement oApplicationCont)
        {
            System.Xml.XmlElement oNewNode = destDoc.CreateElement(m_sAppElementProfileName);

            //ORDER MATTERS
            
            System.Xml.XmlElement oItemNode;

            if (oApplicationCont.Inputs != null && oApplicationCont.Inputs.Count > 0)
            {
                foreach (IApplicationItem item in oApplicationCont.Inputs)
                {
                    oItemNode = this.InnerSerializeItem(destDoc, item); //polimorphism for internal vs network variables
                    XmlUtility.AppendNode(destDoc, oNewNode, oItemNode);
                }
            }

            if (oApplicationCont.Outputs != null && oApplicationCont.Outputs.Count > 0)
            {
                foreach (IApplicationItem item in oApplicationCont.Outputs)
                {
                    oItemNode = this.InnerSerializeItem(destDoc, item); //polimorphism for internal vs network variables
                    XmlUtility.AppendNode(destDoc, oNewNode, oItemNode);
                }
            }
            return oNewNode;
        }

        /// <summary>
        /// Every item is written as ApPoint by ApdApplicationItemSerializer, so inputs and outputs
        /// cannot be told apart by element name.
        /// </summary>
        protected override System.Xml.XmlElement InnerSerializeItem(System.Xml.XmlDocument destDoc, JALBERIO.Common.Items.IApplicationItem item)
        {
            ApdApplicationItemSerializer oItemSerializer = new ApdApplicationItemSerializer(XML_ELEM_APPPROFILE_ITEM);
            return oItemSerializer.Serialize(destDoc, item);
        }
    }
}
