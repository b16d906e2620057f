using DevComponents.DotNetBar;

namespace JALBERIO.CommPro.UI.Layout
{
    public delegate void HeaderDoubleClickCallBack(RibbonBar WinToToggle);

    public enum eWindowsStyle
    {
        RibbonStyle,
        DocumentWithTab,
        PanelStyle,

        // Members the callers use under these names.
        OFFICE_2007_BLUE = PanelStyle,
        CaptionOnly = PanelStyle,
    }

    /// <summary>
    /// Each value equals the percentage it names, so (int)Percentage_25 gives 25; Percentage_Max is
    /// the whole 100.
    /// </summary>
    public enum eDimension
    {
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
        Five = Percentage__5,
        Fifteen = Percentage_15,
        Percent20 = Percentage_20,
        eSmall = Percentage_20,
        Percent25 = Percentage_25,
        Level_25 = Percentage_25,
        Level_35 = Percentage_35,
        Forty = Percentage_40,
        Percent40 = Percentage_40,
        Fifty = Percentage_50,
        eDefaultWidth = Percentage_50,
        eDefaultHeight = Percentage_50,
        Sixty = Percentage_60,
        Percent60 = Percentage_60,
        SixtyFive = Percentage_65,
        NinetyFive = Percentage_95,
        FILL = Percentage_Max,
        Percent75 = Percentage_75,
        PERCENTAGE25 = Percentage_25,
        PERCENTAGE75 = Percentage_75,
        KEY_WIDTH_50 = Percentage__5,
        KEY_WIDTH_250 = Percentage_25,
        KEY_WIDTH_400 = Percentage_40,
        KEY_WIDTH_450 = Percentage_45,
        KEY_WIDTH_600 = Percentage_60,
        KEY_WIDTH_950 = Percentage_95,
    }


    public enum eWindowOrientation
    {
        Horizontal = 0,
        Vertical = 1,
        /// <summary>
        /// 255 keeps the unassigned marker apart from the two real orientations, 0 and 1.
        /// </summary>
        NotAssigned = 0xFF,

        // Members the callers use under these names.
        LEFT = Horizontal,
        eFloat = Vertical,
        eWinOrientationFloating = Vertical,
    }
}
