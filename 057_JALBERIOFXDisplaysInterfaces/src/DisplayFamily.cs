namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents the different display families.
    /// </summary>
    public enum DisplayFamily
    {
        /// <summary>
        /// Not specified.
        /// </summary>
        None,

        /// <summary>
        /// MUI family (T1).
        /// </summary>
        MUI,

        /// <summary>
        /// LCD family (T2).
        /// </summary>
        LCD,

        /// <summary>
        /// SegmentDiaply family (T2).
        /// </summary>
        SevenSegment,

        /// <summary>
        /// GUI family (T3).
        /// </summary>
        GUI
    }
}
