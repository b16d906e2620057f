/*
 * Declares a callback taking a RibbonBar, and enums for window style, size as a percentage and
 * orientation.
 */
using DevComponents.DotNetBar;

namespace JALBERIO.CommPro.UI.Layout
{
    public delegate void HeaderDoubleClickCallBack(RibbonBar WinToToggle);

    public enum eWindowsStyle
    {
        RibbonStyle,
        DocumentWithTab,
        PanelStyle,
    }

    public enum eDimension
    {
        /// <summary>
        /// Each value equals its percentage, in steps of 5 from 5 to 95, so casting gives the
        /// number, e.g. Percentage_35 is 35.
        /// </summary>
        Percentage__5 = 5,
        Percentage_10 = 10,
        Percentage_15 = 15,
        Percentage_20 = 20,
        Percentage_25 = 25,
        Percentage_30 = 30,
        Percentage_35 = 35,
        Percentage_40 = 40,
        Percentage_45 = 45,
        Percentage_50 = 50,
        Percentage_55 = 55,
        Percentage_60 = 60,
        Percentage_65 = 65,
        Percentage_70 = 70,
        Percentage_75 = 75,
        Percentage_80 = 80,
        Percentage_85 = 85,
        Percentage_90 = 90,
        Percentage_95 = 95,

        Percentage_Max = 100,

        // Members the callers use under these names.
        NONE = 0,
    }


    public enum eWindowOrientation
    {
        Horizontal = 0,
        Vertical = 1,
        /// <summary>
        /// 255, kept apart from the 0 and 1 used by Horizontal and Vertical.
        /// </summary>
        NotAssigned = 0xFF,
    }
}
