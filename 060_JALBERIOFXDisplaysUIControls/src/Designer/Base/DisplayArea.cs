using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// A region of the canvas, in cells.
    /// </summary>
    public abstract class DisplayArea
    {
        private Rectangle mArea;

        protected DisplayArea(int x, int y, int width, int height)
        {
            mArea = new Rectangle(x, y, width, height);
        }

        public Rectangle Area
        {
            get { return mArea; }
        }

        public abstract void Draw(Canvas canvas);
    }

    /// <summary>
    /// The area points are placed in; drawn as the grid of the canvas.
    /// </summary>
    public class ClientArea : DisplayArea
    {
        public ClientArea(int x, int y, int width, int height)
            : base(x, y, width, height)
        {
        }

        public override void Draw(Canvas canvas)
        {
        }
    }
}
