namespace JALBERIO.Common.Displays.Buttons
{
    /// <summary>
    /// Values are explicit, so NoTarget is 2, not 0; the default value is Point.
    /// </summary>
    public enum TargetTypeEnum
    {
        Point = 0,
        Page = 1,
        NoTarget = 2,

        // Members the callers use under these names.
        NodeNumber = 3,
        PageId = 4,
        Object = 5,
        OBJECT = 6,
        DATAPOINT = 7,
        NONE = 8,
    }
}
