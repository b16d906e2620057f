using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    public class ApdObjectItemSerializer : ApdInternalItemSerializer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ApdObjectItemSerializer"/> class.
        /// </summary>
        public ApdObjectItemSerializer(string defaultName)
            : base(defaultName)
        {
        }

        #region ApdInternalItemSerializer Members
        protected override XmlElement InnerSerializeHeader(XmlDocument destDoc, IApplicationItem oAppItem)
        {
            // The direct cast throws InvalidCastException when the item is not an IInternalItem,
            // so the later null check never sees a null here.
            IInternalItem iitem = (IInternalItem)oAppItem;


            // The element name comes from the base class, so every internal item is written under
            // the same tag.
            XmlElement xeItem = destDoc.CreateElement(sApplicationItemName);

            //key attribute
            if (!string.IsNullOrEmpty(iitem.Key))
                XmlUtility.AddAttribute(destDoc, xeItem, XML_ATTR_APPLICATIONITEM_KEY, iitem.Key);

            // display name
            XmlUtility.AddAttribute(destDoc, xeItem, XML_ATTR_APPLICATIONITEM_NAME, oAppItem.UserName);

            // value
            iitem = oAppItem as IInternalItem;
            // Only output and attribute items get an extra attribute, the ones DeviceAppsParserV6
            // reads back; inputs are written with key and name alone.
            if (iitem != null)
            {
                switch (iitem.Direction)
                {
                    case eDirection.Output:
                        // Output items store UI visibility instead of a value, as a numeric boolean
                        // string.
                        xeItem.SetAttribute(ApdInternalItemSerializer.XML_ATTR_INTERNALITEM_ISUIVISIBLE, BaseConverter.BoolToNumericString(iitem.IsUIVisible));
                        break;

                    case eDirection.Undefined:
                        xeItem.SetAttribute(XML_ATTR_APPLICATIONITEM_VALUE, iitem.Value.Serialize());
                        break;
                }
            }

            // return
            return xeItem;
        }

        /// <summary>
        /// Object items carry no extended information block.
        /// </summary>
        protected override XmlElement InnerSerializeExtendedInfos(XmlDocument destDoc, IApplicationItem oAppItem)
        {
            return null;
        }
        #endregion
    }
}
