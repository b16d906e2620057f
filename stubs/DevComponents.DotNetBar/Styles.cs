// Stand-in for DevComponents.DotNetBar: colour schemes and styles, kept as plain values.
using System.Drawing;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// A colour given directly or as a part of the colour scheme.
    /// </summary>
    public class ColorEx
    {
        private Color m_Color = Color.Empty;
        private eColorSchemePart m_ColorSchemePart = eColorSchemePart.None;

        public Color Color { get { return m_Color; } set { m_Color = value; } }
        public eColorSchemePart ColorSchemePart { get { return m_ColorSchemePart; } set { m_ColorSchemePart = value; } }

        /// <summary>The colour to paint with, or Color.Empty when none is given.</summary>
        internal Color GetColor()
        {
            if (!m_Color.IsEmpty) return m_Color;
            // Parts resolve through a static call to fixed system colours, not through any
            // ColorScheme instance. Setting a scheme's colours, including the BarCaption ones,
            // therefore never changes what is painted, whereas DotNetBar resolves parts against
            // the control's scheme.
            return ColorScheme.GetPartColor(m_ColorSchemePart);
        }
    }

    /// <summary>
    /// Style of a panel: background, text, border.
    /// </summary>
    public class ItemStyle
    {
        private readonly ColorEx m_BackColor1 = new ColorEx();
        private readonly ColorEx m_BackColor2 = new ColorEx();
        private readonly ColorEx m_ForeColor = new ColorEx();
        private readonly ColorEx m_BorderColor = new ColorEx();

        public ColorEx BackColor1 { get { return m_BackColor1; } }
        public ColorEx BackColor2 { get { return m_BackColor2; } }
        public ColorEx ForeColor { get { return m_ForeColor; } }
        public ColorEx BorderColor { get { return m_BorderColor; } }
        public StringAlignment Alignment { get; set; } = StringAlignment.Near;
        public eBorderType Border { get; set; } = eBorderType.None;
        public eBorderSide BorderSide { get; set; } = eBorderSide.Left | eBorderSide.Right | eBorderSide.Top | eBorderSide.Bottom;
        public int GradientAngle { get; set; }
        public eBackgroundImagePosition BackgroundImagePosition { get; set; }
        public Font Font { get; set; }
        public int MarginLeft { get; set; }
    }

    /// <summary>
    /// Style of an element (ribbon bar title, explorer bar background).
    /// </summary>
    public class ElementStyle
    {
        public Color BackColor { get; set; } = Color.Empty;
        public Color BackColor2 { get; set; } = Color.Empty;
        public int BackColorGradientAngle { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public Color TextColor { get; set; } = Color.Empty;
        public Color TextShadowColor { get; set; } = Color.Empty;
        public Point TextShadowOffset { get; set; }
        public int PaddingBottom { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
    }

    /// <summary>
    /// Colours of bars and panels. Parts resolve to system colours.
    /// </summary>
    public class ColorScheme
    {
        public ColorScheme() { }
        /// <summary>
        /// The style is ignored, so every scheme gets the same colours, whereas DotNetBar's
        /// constructor sets colours for the given style.
        /// </summary>
        public ColorScheme(eDotNetBarStyle style) { }

        public Color BarCaptionBackground { get; set; } = SystemColors.ActiveCaption;
        public Color BarCaptionInactiveBackground { get; set; } = SystemColors.InactiveCaption;
        public Color BarCaptionText { get; set; } = SystemColors.ActiveCaptionText;
        public Color BarCaptionInactiveText { get; set; } = SystemColors.InactiveCaptionText;

        internal static Color GetPartColor(eColorSchemePart part)
        {
            switch (part)
            {
                case eColorSchemePart.BarBackground:
                case eColorSchemePart.PanelBackground:
                    return SystemColors.Control;
                case eColorSchemePart.BarBackground2:
                case eColorSchemePart.PanelBackground2:
                    return SystemColors.ControlLight;
                case eColorSchemePart.ItemBackground:
                    return SystemColors.Window;
                case eColorSchemePart.PanelBorder:
                    return SystemColors.ControlDark;
                case eColorSchemePart.ItemText:
                case eColorSchemePart.PanelText:
                    return SystemColors.ControlText;
            }
            return Color.Empty;
        }
    }

    /// <summary>
    /// Colours of a tab strip.
    /// </summary>
    public class TabColorScheme
    {
        public TabColorScheme() { }
        /// <summary>
        /// The style is ignored here as well. Every instance starts with the defaults below.
        /// </summary>
        public TabColorScheme(eTabStripStyle style) { }

        public Color TabBackground { get; set; } = SystemColors.Control;
        public Color TabBackground2 { get; set; } = Color.Empty;
        public Color TabItemBackground { get; set; } = SystemColors.Control;
        public Color TabItemHotBackground { get; set; } = SystemColors.ControlLight;
        public Color TabItemHotBackground2 { get; set; } = Color.Empty;
        public Color TabItemHotText { get; set; } = SystemColors.ControlText;
        public Color TabItemSelectedBackground { get; set; } = SystemColors.Window;
        public Color TabItemSelectedText { get; set; } = SystemColors.ControlText;
        public Color TabItemText { get; set; } = SystemColors.ControlText;
    }
}
