/*
 * Adds to the application item serializer two overrides that the base calls while writing an item.
 * InnerSerializeHeader puts IsUIVisible on the header element the base built.
 * InnerSerializeExtendedInfos supplies a GraphicInfos element built by ApdGraphicInfosSerializer.
 * The constructor only passes defaultName on to the base.
 */
using System.Xml;

using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    /// <summary>
    /// Writes an internal (device or macro) item: the application item header plus IsUIVisible,
    /// and its GraphicInfos, as DeviceAppsParserV6 reads them.
    /// </summary>
    public class ApdInternalItemSerializer : ApdApplicationItemSerializer
    {
        public const string XML_ATTR_INTERNALITEM_ISUIVISIBLE = "IsUIVisible";

        public ApdInternalItemSerializer(string defaultName) : base(defaultName)
        {
        }

        protected override XmlElement InnerSerializeHeader(XmlDocument destDoc, IApplicationItem oAppItem)
        {
            // The base header is built first, so IsUIVisible is added to the base's element rather
            // than to a new one.
            XmlElement oItemEl = base.InnerSerializeHeader(destDoc, oAppItem);

            IInternalItem oInternalItem = oAppItem as IInternalItem;
            // Items that aren't IInternalItem keep the base header unchanged, without IsUIVisible.
            if (oInternalItem != null)
            {
                oItemEl.SetAttribute(XML_ATTR_INTERNALITEM_ISUIVISIBLE, BaseConverter.BoolToNumericString(oInternalItem.IsUIVisible));
            }

            return oItemEl;
        }

        protected override XmlElement InnerSerializeExtendedInfos(XmlDocument destDoc, IApplicationItem oAppItem)
        {
            ICanvasElement oCanvasElement = oAppItem as ICanvasElement;
            // An item that isn't a canvas element gets null instead of a GraphicInfos element.
            if (oCanvasElement == null)
            {
                return null;
            }

            ApdGraphicInfosSerializer oGraphicInfosSerializer = new ApdGraphicInfosSerializer();
            return oGraphicInfosSerializer.Serialize(destDoc, oCanvasElement);
        }
    }
}
