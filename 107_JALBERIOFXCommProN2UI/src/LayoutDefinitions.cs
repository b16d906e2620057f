namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Layout window ids beside eWindowIDs: the watch window is docked below the profile window,
    /// the details window beside the device window.
    /// </summary>
    public enum eDockWindowLocations
    {
        DOCKED_BOTTOM = eWindowIDs.KEY_WIN_WATCH_VIEW
    }

    public enum eWindowGroupIDs
    {
        LAY_DEFAULT_DETAILS_ID = eWindowIDs.KEY_WIN_DETAILS_VIEW
    }

    public enum eWindowPriorities
    {
        WIN_SET_TO_VIEW = eWindowIDs.KEY_WIN_DEVICE_VIEW
    }

    /// <summary>
    /// N2 regions by their number on the bus.
    /// </summary>
    public enum eRegionID
    {
        REGION_AI = 1,
        REGION_BI = 2,
        REGION_AO = 3,
        REGION_BO = 4,
        REGION_ADF = 5,
        REGION_ADI = 6,
        REGION_BD = 7
    }
}
