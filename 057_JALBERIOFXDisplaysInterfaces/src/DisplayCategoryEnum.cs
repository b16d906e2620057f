namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Defines all the possible categories for an FX or Gardevio Display
    /// </summary>
    public enum DisplayCategoryEnum
    {
        /// <summary>
        /// Matrix Display Category
        /// </summary>
        Matrix = 1,
        /// <summary>
        /// Segment Display Category
        /// </summary>
        Segment = 2,
        /// <summary>
        /// Graphic Display Category
        /// </summary>
        Graphic = 3
    }
}
