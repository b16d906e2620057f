/*
 * Collects the labels among a container's graphic objects into one Labels element. Serialize skips
 * every object that isn't an IGraphicLabel. pSerializeLabel writes each label as child elements,
 * using pGetTextAlignementCode to turn the alignment into a number. The Labels element is returned
 * unattached, or null when the list is null or empty.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Xml;

using JALBERIO.Common.Drawing;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    /// <summary>
    /// Writes the graphic objects of a container as Labels/Label, in the form DeviceAppsParserV5
    /// reads back (Text, Position, TextAlignement, FontName, FontSize, FontStyle, BorderStyle,
    /// BorderColor).
    /// </summary>
    public class ApdGraphicObjectsSerializer
    {
        protected const string XML_ELEM_LABELS = "Labels";
        protected const string XML_ELEM_LABEL = "Label";

        public XmlElement Serialize(XmlDocument destDoc, IList<IGraphicObject> graphicObjects)
        {
            XmlElement oLabelsEl = null;

            // A list that has objects but no labels still yields an empty Labels element, not
            // null.
            if (graphicObjects != null && graphicObjects.Count > 0)
            {
                oLabelsEl = destDoc.CreateElement(XML_ELEM_LABELS);
                foreach (IGraphicObject oGraphicObject in graphicObjects)
                {
                    IGraphicLabel oLabel = oGraphicObject as IGraphicLabel;
                    if (oLabel != null)
                    {
                        oLabelsEl.AppendChild(pSerializeLabel(destDoc, oLabel));
                    }
                }
            }

            return oLabelsEl;
        }

        private XmlElement pSerializeLabel(XmlDocument destDoc, IGraphicLabel oLabel)
        {
            XmlElement oLabelEl = destDoc.CreateElement(XML_ELEM_LABEL);
            // A label with no Location is written at 0,0.
            int nLeft = (oLabel.Location != null) ? oLabel.Location.X : 0;
            int nTop = (oLabel.Location != null) ? oLabel.Location.Y : 0;

            XmlUtility.AddNode(destDoc, oLabelEl, "Text", oLabel.Text);
            // Position is "left,top,width,height"; for example, a label at (10,20) sized 100 by 15
            // gives "10,20,100,15".
            XmlUtility.AddNode(destDoc, oLabelEl, "Position", nLeft + "," + nTop + "," + oLabel.Size.Width + "," + oLabel.Size.Height);
            XmlUtility.AddNode(destDoc, oLabelEl, "TextAlignement", pGetTextAlignementCode(oLabel.TextAlignment).ToString());
            // Without a font, all three font elements are left out together.
            if (oLabel.Font != null)
            {
                XmlUtility.AddNode(destDoc, oLabelEl, "FontName", oLabel.Font.Name);
                // The invariant culture keeps the decimal point, so a size of 8.25 is written
                // "8.25" even under a culture that uses a decimal comma.
                XmlUtility.AddNode(destDoc, oLabelEl, "FontSize", oLabel.Font.Size.ToString(CultureInfo.InvariantCulture));
                XmlUtility.AddNode(destDoc, oLabelEl, "FontStyle", oLabel.Font.Style.ToString());
            }
            XmlUtility.AddNode(destDoc, oLabelEl, "BorderStyle", oLabel.BorderStyle.ToString());
            // The color is stored as its signed ARGB integer; opaque black, for example, becomes
            // -16777216.
            XmlUtility.AddNode(destDoc, oLabelEl, "BorderColor", oLabel.BorderColor.ToArgb().ToString());

            return oLabelEl;
        }

        /// <summary>
        /// The codes the label reader knows: any other alignment is written as 0 (top left).
        /// </summary>
        private int pGetTextAlignementCode(ContentAlignment eAlignment)
        {
            switch (eAlignment)
            {
                case ContentAlignment.BottomLeft:
                    return 2;
                case ContentAlignment.TopRight:
                    return 3;
                case ContentAlignment.BottomRight:
                    return 5;
                case ContentAlignment.TopCenter:
                    return 6;
                // For example, MiddleCenter and MiddleLeft both land here and are written as 0.
                default:
                    return 0;
            }
        }
    }
}
