namespace JALBERIO.Common.Displays
{
    public enum DisplayFamily
    {
        /// <summary>
        /// None = 0 is the default for an unset family.
        /// </summary>
        None = 0,
        MUI = 1,
        LCD = 2,
        SevenSegment = 3,
        GUI = 4,

        // Members the callers use under these names.
        Direct = 5,
        Normal = 6,
    }
}
