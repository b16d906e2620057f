using JALBERIO.Common.Utilities;
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Representa un área de cabecera dentro del area de dibujo.
    /// </summary>
    public class HeaderArea :  DisplayArea
    {
        /// <summary>
        /// Crea un nuevo objeto HeaderArea
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="width"></param>
        /// <param name="height"></param>
        public HeaderArea(int x, int y, int width, int height)
            : base(x, y, width, height)
        {
        }

        /// <summary>
        /// Dibuja el area de cabecera.
        /// </summary>
        /// <param name="canvas"></param>
        public override void Draw(Canvas canvas)
        {
            // Draws only an orange outline matching the area bounds; the header interior is left
            // unfilled.
            canvas.DrawRectangle(canvas.Graphics, Color.Orange, this.Area.X, this.Area.Y, this.Area.Width, this.Area.Height);
        }
    }
}
