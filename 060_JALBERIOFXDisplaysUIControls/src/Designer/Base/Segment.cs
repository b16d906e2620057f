using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Page surface of the segment displays: scrolls through the rows of the page.
    /// </summary>
    public class Segment : DisplaySurface, IPageSurface
    {
        public bool CanAdd(PointTypes pointType)
        {
            return true;
        }

        public int VerticalMaxScrollValue
        {
            get { return DisplaySize.Height - ViewSize.Height; }
        }

        public int VerticalLargeChange
        {
            get { return ViewSize.Height; }
        }

        public int VerticalSmallChange
        {
            get { return 1; }
        }

        public bool SupportsInsertRow
        {
            get { return false; }
        }

        public bool CanInsertRow
        {
            get { return false; }
        }

        public void InsertRow()
        {
        }

        public Rectangle PasteableArea
        {
            get { return this.ClientArea; }
        }

        void IPageSurface.Invalidate()
        {
            base.Invalidate();
        }
    }

    /// <summary>
    /// Segment surface of the LCD displays: draws the sign dot before each row.
    /// </summary>
    public class LCD : Segment
    {
        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

            using (SolidBrush brush = new SolidBrush(Color.FromArgb(DigitEffectAlpha, TextColor)))
            {
                for (int y = 0; y < ViewSize.Height; y++)
                    pe.Graphics.FillEllipse(brush, 1, ToY(y) + ToY(1) / 2 - 2, 4, 4);
            }
        }
    }
}
