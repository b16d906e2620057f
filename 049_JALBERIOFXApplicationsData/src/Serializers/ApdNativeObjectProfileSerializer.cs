/*
 * Profile serializer for native objects that writes every item with ApdObjectItemSerializer and
 * filters the groups by direction. Inputs always come out as an empty group, so CreateNode drops
 * them. Outputs keep only the items marked UI-visible, and attributes keep every item.
 */
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    public class ApdNativeObjectProfileSerializer : ApdProfileSerializer
    {
        public ApdNativeObjectProfileSerializer() : base(XML_ELEM_PROFILE_DEFAULT)
        {

        }

        public ApdNativeObjectProfileSerializer(string defaultName) : base(defaultName)
        {

        }

        /// <summary>
        /// Returns null for a null or empty list. Each foreach casts items to IInternalItem, so an
        /// item that does not implement it throws InvalidCastException.
        /// </summary>
        protected override System.Xml.XmlElement InnerSerializeItems(System.Xml.XmlDocument destDoc, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IApplicationItem> items, JALBERIO.Common.Items.eDirection direction)
        {
            System.Xml.XmlElement oNewNode = null;
            
            if ((items != null) && (items.Count > 0))
            {
                System.Xml.XmlElement oItemNode;
                switch (direction)
                {
                    case eDirection.Input:
                        // The Inputs container gets no children here, so CreateNode leaves it out
                        // of the profile.
                        oNewNode = destDoc.CreateElement(XML_ELEM_PROFILE_INPUTS);
                        break;
                    case eDirection.Output:
                        oNewNode = destDoc.CreateElement(XML_ELEM_PROFILE_OUTPUTS);
                        // Outputs that are not UI-visible are left out; if none is visible, the
                        // empty Outputs group is also dropped by CreateNode.
                        foreach (IInternalItem item in items)
                        {
                            if (item.IsUIVisible)
                            {
                                oItemNode = this.InnerSerializeItem(destDoc, item); //polimorphism for internal vs network variables
                                XmlUtility.AppendNode(destDoc, oNewNode, oItemNode);
                            }
                        }
                        break;
                    case eDirection.Undefined:
                        oNewNode = destDoc.CreateElement(XML_ELEM_PROFILE_ATTRIBUTES);
                        foreach (IInternalItem item in items)
                        {
                            oItemNode = this.InnerSerializeItem(destDoc, item); //polimorphism for internal vs network variables
                            XmlUtility.AppendNode(destDoc, oNewNode, oItemNode);
                        }
                        break;
                }
               
            }

            return oNewNode;
        }

        /// <summary>
        /// Element names follow the item's own Direction. A direction outside the three cases
        /// leaves the name null when it is passed to ApdObjectItemSerializer.
        /// </summary>
        protected override System.Xml.XmlElement InnerSerializeItem(System.Xml.XmlDocument destDoc, JALBERIO.Common.Items.IApplicationItem item)
        {
            string strItemNodeName = null;
            switch (item.Direction)
            {
                case eDirection.Input:
                    strItemNodeName = XML_ELEM_PROFILE_INPUT;
                    break;
                case eDirection.Output:
                    strItemNodeName = XML_ELEM_PROFILE_OUTPUT;
                    break;
                case eDirection.Undefined:
                    strItemNodeName = XML_ELEM_PROFILE_ATTRIBUTE;
                    break;
            }
            ApdApplicationItemSerializer oItemSerializer = new ApdObjectItemSerializer(strItemNodeName);
            return oItemSerializer.Serialize(destDoc, item);
        }
    }
}
