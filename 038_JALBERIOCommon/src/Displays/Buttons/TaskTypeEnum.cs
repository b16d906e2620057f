using System;

namespace JALBERIO.Common.Displays.Buttons
{
    /// <summary>
    /// Names and values differ: Num4 is 2 and FP is 3, so these are ordinal codes, not byte sizes.
    /// </summary>
    public enum TaskTypeEnum
    {
        Num1 = 0,
        Num2 = 1,
        Num4 = 2,
        FP = 3,
        Enum = 4,
        Page = 5,
        System = 6,

        // Members the callers use under these names.
        TARGET_DP = 7,
        TARGET_OBJECT = 8,
    }

} // End of namespace JALBERIO.Common.Displays.Buttons
