using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer.Base
{
    /// <summary>
    /// A text one row high, one cell per character.
    /// </summary>
    public class TextElement : UIElement
    {
        private string mText;

        public TextElement(int x, int y, string text)
            : base(x, y, (text ?? string.Empty).Length, 1)
        {
            mText = text ?? string.Empty;
        }

        public virtual string Text
        {
            get { return mText; }
            set
            {
                mText = value ?? string.Empty;
                SetArea(new Rectangle(Area.X, Area.Y, mText.Length, 1));
            }
        }

        public override void Draw(Canvas canvas)
        {
            canvas.DrawText(canvas.Graphics, canvas.TextColor, Text, Area.X, Area.Y);
            if (IsSelected)
                canvas.DrawFocusRectangle(canvas.Graphics, Area, true, false);
        }
    }
}
