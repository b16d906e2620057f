using JALBERIO.Utilities.Drawing;

namespace JALBERIO.Common.Drawing
{
    /// <summary>
    /// Interface to be implemented by an element that should be displayed in a Canvas
    /// </summary>
    public interface ICanvasElement
    {
        /// <summary>
        /// Position of the element on the canvas.
        /// </summary>
        GraphicPoint Location { get; set; }
    }
}
