/*
 * Rubber-band box for the designer: it starts as a 1x1 area at the origin point, Resize stretches
 * it toward a new position, and Draw paints it as a focus rectangle.
 */
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer {
	internal class SelectionRectangle : UIElement {
		Point mOrigin;
		public SelectionRectangle(Point origin) : 
			base( new Rectangle(origin, new Size(1, 1))) {
			mOrigin = origin;
		}

		public override void Draw(Canvas canvas) {
			canvas.DrawFocusRectangle(canvas.Graphics, this.Area, false, false);
		}

		public void Resize(Point newPosition) {
			int x = mOrigin.X;
			int y = mOrigin.Y;

			int width = (newPosition.X - mOrigin.X);
			int height =  (newPosition.Y - mOrigin.Y);
			
			// A drag above or left of the origin gives a negative span, so the corner moves back
			// by that span: origin 10 and new position 4 give x 4 and width 6.
			if (width < 0)
				x += width;

			if (height < 0)
				y += height;

			Rectangle area = new Rectangle(x, y, 
				System.Math.Abs(width), System.Math.Abs(height));

			this.SetArea(area);

		}
	}
}
