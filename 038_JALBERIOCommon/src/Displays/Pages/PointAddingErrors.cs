using System;

namespace JALBERIO.Common.Displays.Pages
{
    /// <summary>
    /// Flags, so several failures can be reported together; for example TooManyN1Point |
    /// PointOverlapped is 0x81.
    /// </summary>
    [Flags]
    public enum PointAddingErrors
    {
        NoErrors            = 0,
        TooManyN1Point      = 1,
        TooManyN2Point      = 2,
        TooManyN4Point      = 4,
        TooManyFloatPoint   = 8,
        TooManyLogicPoint   = 0x0010,
        PointOutOfPage      = 0x0020,
        TheRowIsInUse       = 0x0040,
        PointOverlapped     = 0x0080,
        TooManyPointsOnPage = 0x0100,
        UnsupportedSNVT     = 0x0200
    }
} //End of PointAddingErrors enum...
