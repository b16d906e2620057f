/*
 * Categories of display items, read through IDisplayItem.CategoryId.
 */
namespace JALBERIO.FX.Displays.Interfaces.Points
{
    public enum DisplayItemCategory
    {
        NoCategory,
        UoM,
        Language,
        N2Comm,
        Time,
        DisplaySettings
    }
}
