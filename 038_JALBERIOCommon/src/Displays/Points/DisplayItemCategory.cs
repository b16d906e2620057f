namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// NoCategory (0) is the default value.
    /// </summary>
    public enum DisplayItemCategory
    {
        NoCategory,
        UoM,
        Language,
        N2Comm,
        Time,
        DisplaySettings,

        // Members the callers use under these names.
        eMeasureSystem = 6,
        SystemGroup = 7,
    }

}
