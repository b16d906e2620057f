/*
 * Builds the GraphicInfos element of one canvas element in the caller's document. Serialize starts
 * from the bare element of CreateGraphicInfoElement and adds Location and, for child elements,
 * PresentationOrder. SerializeExtrapoints can then add a graphic target's source path to that same
 * element. The element is returned unattached, so the caller places it.
 */
using System.Xml;

using JALBERIO.Common.Drawing;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    /// <summary>
    /// Writes the GraphicInfos element (Location, PresentationOrder, ExtraPoints) that the V6
    /// parsers read back.
    /// </summary>
    public class ApdGraphicInfosSerializer
    {
        protected const string XML_ELEM_GRAPHICINFOS = "GraphicInfos";
        protected const string XML_ATTR_LOCATION = "Location";
        protected const string XML_ATTR_PRESENTATIONORDER = "PresentationOrder";
        protected const string XML_ATTR_EXTRAPOINTS = "ExtraPoints";

        public XmlElement CreateGraphicInfoElement(XmlDocument destDoc)
        {
            return destDoc.CreateElement(XML_ELEM_GRAPHICINFOS);
        }

        public XmlElement Serialize(XmlDocument destDoc, ICanvasElement oCanvasElement)
        {
            XmlElement oGraphicInfosEl = CreateGraphicInfoElement(destDoc);

            // Without a location the attribute is left out rather than written empty.
            if (oCanvasElement.Location != null)
            {
                oGraphicInfosEl.SetAttribute(XML_ATTR_LOCATION, oCanvasElement.Location.ToString());
            }

            // Only IChildCanvasElement has a PresentationOrder; other canvas elements get no such
            // attribute.
            IChildCanvasElement oChildElement = oCanvasElement as IChildCanvasElement;
            if (oChildElement != null)
            {
                oGraphicInfosEl.SetAttribute(XML_ATTR_PRESENTATIONORDER, oChildElement.PresentationOrder.ToString());
            }

            return oGraphicInfosEl;
        }

        public void SerializeExtrapoints(XmlDocument destDoc, XmlElement oGraphicInfosEl, IGraphicTarget oTarget)
        {
            // Nothing is written when the target or its path is null, so the element keeps only
            // what Serialize put there.
            if (oTarget != null && oTarget.PathToSource != null)
            {
                oGraphicInfosEl.SetAttribute(XML_ATTR_EXTRAPOINTS, oTarget.PathToSource.Serialize());
            }
        }
    }
}
