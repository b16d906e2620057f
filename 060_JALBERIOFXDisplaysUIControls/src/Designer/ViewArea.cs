using System.Drawing;


namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
	/// <summary>
	/// Display area drawn as a view area border with a given color.
	/// </summary>
	public class ViewArea : DisplayArea
    {
        private Color mColor;

        public ViewArea(int x, int y, int width, int height, Color borderColor)
            : base(x, y, width, height)
        {
            mColor = borderColor;
        }

        public override void Draw(Canvas canvas)
        {
            // Area is relative to the canvas client area, so its origin is offset. For example,
            // Area.X 10 with ClientArea.X 5 draws at 15.
            canvas.DrawViewAreaBorder(canvas.Graphics, mColor, 3, 255, Area.X + canvas.ClientArea.X, Area.Y + canvas.ClientArea.Y, Area.Width, Area.Height);
        }
    }
}
