// Stand-in for DevComponents.DotNetBar: a panel painted from its style (background, border, text).
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class PanelEx : Panel
    {
        private readonly ItemStyle m_Style = new ItemStyle();
        /// <summary>
        /// Kept for callers but never read when painting. Scheme parts resolve to fixed system
        /// colours through ColorScheme.GetPartColor, whereas DotNetBar's PanelEx takes them from
        /// this ColorScheme.
        /// </summary>
        private readonly ColorScheme m_ColorScheme = new ColorScheme();

        public PanelEx()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
        }

        public ItemStyle Style
        {
            get { return m_Style; }
        }

        public ColorScheme ColorScheme
        {
            get { return m_ColorScheme; }
        }

        public Color CanvasColor { get; set; } = SystemColors.Control;
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        /// <summary>
        /// AntiAlias and ThemeAware are stored and never read, so painting is the same whatever
        /// they hold, unlike DotNetBar, where they switch text smoothing and themed drawing.
        /// </summary>
        public bool AntiAlias { get; set; }
        public bool ThemeAware { get; set; }

        public override string Text
        {
            get { return base.Text; }
            set { base.Text = value; Invalidate(); }
        }

        /// <summary>Looks like a caption: bar colours, a line around.</summary>
        public void ApplyLabelStyle()
        {
            m_Style.BackColor1.ColorSchemePart = eColorSchemePart.BarBackground;
            m_Style.BackColor2.ColorSchemePart = eColorSchemePart.BarBackground2;
            m_Style.ForeColor.ColorSchemePart = eColorSchemePart.ItemText;
            m_Style.BorderColor.ColorSchemePart = eColorSchemePart.PanelBorder;
            m_Style.Border = eBorderType.SingleLine;
            m_Style.Alignment = StringAlignment.Near;
            m_Style.GradientAngle = 90;
            Invalidate();
        }

        /// <summary>Looks like a panel: panel colours, a line around.</summary>
        public void ApplyPanelStyle()
        {
            m_Style.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground;
            m_Style.BackColor2.ColorSchemePart = eColorSchemePart.PanelBackground2;
            m_Style.ForeColor.ColorSchemePart = eColorSchemePart.PanelText;
            m_Style.BorderColor.ColorSchemePart = eColorSchemePart.PanelBorder;
            m_Style.Border = eBorderType.SingleLine;
            m_Style.GradientAngle = 90;
            Invalidate();
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            Rectangle r = ClientRectangle;
            Color back1 = m_Style.BackColor1.GetColor();
            Color back2 = m_Style.BackColor2.GetColor();
            if (back1.IsEmpty) back1 = BackColor;
            if (back2.IsEmpty || r.Width <= 0 || r.Height <= 0)
            {
                using (Brush brush = new SolidBrush(back1)) e.Graphics.FillRectangle(brush, r);
            }
            else
            {
                using (Brush brush = new LinearGradientBrush(r, back1, back2, m_Style.GradientAngle)) e.Graphics.FillRectangle(brush, r);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle r = ClientRectangle;
            if (m_Style.Border != eBorderType.None && r.Width > 0 && r.Height > 0)
            {
                Color border = m_Style.BorderColor.GetColor();
                if (border.IsEmpty) border = SystemColors.ControlDark;
                using (Pen pen = new Pen(border))
                {
                    eBorderSide sides = m_Style.BorderSide;
                    if ((sides & eBorderSide.Left) != 0) e.Graphics.DrawLine(pen, r.Left, r.Top, r.Left, r.Bottom - 1);
                    if ((sides & eBorderSide.Right) != 0) e.Graphics.DrawLine(pen, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1);
                    if ((sides & eBorderSide.Top) != 0) e.Graphics.DrawLine(pen, r.Left, r.Top, r.Right - 1, r.Top);
                    if ((sides & eBorderSide.Bottom) != 0) e.Graphics.DrawLine(pen, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1);
                }
            }
            if (!string.IsNullOrEmpty(Text))
            {
                Color fore = m_Style.ForeColor.GetColor();
                if (fore.IsEmpty) fore = ForeColor;
                TextFormatFlags flags = TextFormatFlags.EndEllipsis | TextFormatFlags.VerticalCenter;
                flags |= m_Style.Alignment == StringAlignment.Center ? TextFormatFlags.HorizontalCenter
                    : m_Style.Alignment == StringAlignment.Far ? TextFormatFlags.Right : TextFormatFlags.Left;
                Rectangle text = new Rectangle(r.X + 2 + m_Style.MarginLeft, r.Y, Math.Max(0, r.Width - 4 - m_Style.MarginLeft), r.Height);
                TextRenderer.DrawText(e.Graphics, Text, m_Style.Font ?? Font, text, fore, flags);
            }
        }
    }
}
