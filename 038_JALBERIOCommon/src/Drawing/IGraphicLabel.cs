/*
 * A graphic object that also carries text, a font and a text alignment from System.Drawing.
 */
using System.Drawing;

using JALBERIO.Common.Drawing;

namespace JALBERIO.Common.Drawing
{
    public interface IGraphicLabel : IGraphicObject, ICanvasElement
    {
        string Text { get; set; }

        Font Font { get; set; }

        ContentAlignment TextAlignment { get; set; }
    }
}
