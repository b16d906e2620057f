namespace JALBERIO.Common.Displays
{
    public enum DisplayCategoryEnum
    {
        /// <summary>
        /// Explicit values start at 1, so 0 is not a valid category.
        /// </summary>
        Matrix      = 0x01,
        Segment     = 0x02,
        Graphic     = 0x03,

        // Members the callers use under these names.
        ACV = 4,
        Dashboard = 5,
    }
}
