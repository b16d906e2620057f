/*
 * Describes a keyed shape on a canvas. It has fore, back and border colours, a border width and
 * dash style, a shape type and a size. Its read-only graphic object ID comes from an enum whose
 * only member is Label.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace JALBERIO.Common.Drawing
{
    public interface IGraphicObject : ICanvasElement
    {
        string Key { get; set; }

        Color ForeColor { get; set; }
        Color BackColor { get; set; }

        Color BorderColor { get; set; }
        
        int BorderWidth { get; set; }

        DashStyle BorderStyle { get; set; }
        
        eShapeType ShapeType { get; set; }

        Size Size { get; set; }

        eGraphicObjectID GraphicObjectID { get; }
    }
    public enum eGraphicObjectID 
    {
        Label
    }
}
