// Stand-in for DevComponents.DotNetBar: the style and layout enums the callers set.
using System;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// Only some members of the library's enums are declared here; the library's eDotNetBarStyle,
    /// for one, also has OfficeXP and Office2000.
    /// </summary>
    public enum eDotNetBarStyle { Office2003, VS2005, Office2007 }

    public enum eColorSchemePart
    {
        None, BarBackground, BarBackground2, ItemBackground, ItemText, PanelBackground, PanelBackground2,
        PanelBorder, PanelText
    }

    public enum eBorderType { None, SingleLine, DoubleLine, Etched, RaisedInner, Sunken }

    [Flags]
    public enum eBorderSide { None = 0, Left = 1, Right = 2, Top = 4, Bottom = 8 }

    public enum eBackgroundImagePosition { Tile }

    public enum eButtonStyle { Default, ImageAndText }

    public enum eImagePosition { Left, Right, Top }

    public enum eDockSide { None, Left, Right, Top, Bottom, Document }

    public enum eLayoutType { Toolbar, DockContainer }

    public enum eOrientation { Horizontal, Vertical }

    public enum ePopupAnimation { None, System, RandomSlideOrFade }

    public enum eGrabHandleStyle { None, Caption, ResizeHandle }

    public enum eHotTrackingStyle { None }

    public enum eSideBarAppearance { Traditional }

    public enum eExplorerBarStockStyle { Blue, BlueSpecial }

    public enum eTabStripStyle { Flat, Office2007Dock, OneNote, RoundHeader }

    public enum eTabStripAlignment { Top, Bottom }

    public enum eTabLayoutType { FixedWithNavigationBox }

    public enum eTabItemColor { Default }

    /// <summary>
    /// Each shortcut carries the key combination it stands for.
    /// </summary>
    public enum eShortcut
    {
        F1 = Keys.F1, F5 = Keys.F5, F7 = Keys.F7,
        Del = Keys.Delete, Ins = Keys.Insert,
        CtrlA = Keys.Control | Keys.A, CtrlC = Keys.Control | Keys.C, CtrlV = Keys.Control | Keys.V,
        CtrlX = Keys.Control | Keys.X, CtrlY = Keys.Control | Keys.Y, CtrlZ = Keys.Control | Keys.Z
    }
}
