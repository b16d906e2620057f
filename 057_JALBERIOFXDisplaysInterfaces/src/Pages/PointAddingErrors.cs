using System;

namespace JALBERIO.FX.Displays.Interfaces.Pages
{
    /// <summary>
    /// Bitmask describing the errors that can be given when an IPoint is added to an IPage.
    /// </summary>
    [Flags]
    public enum PointAddingErrors
    {
        /// <summary>
        /// Flags: one value may hold several errors, for example 0x41 is a too-many-N1 error plus a
        /// row in use.
        /// </summary>
        NoErrors = 0,
        TooManyN1Point = 1,
        TooManyN2Point = 2,
        TooManyN4Point = 4,
        TooManyFloatPoint = 8,
        TooManyLogicPoint = 0x10,
        PointOutOfPage = 0x20,
        TheRowIsInUse = 0x40,
        PointOverlapped = 0x80,
        TooManyPointsOnPage = 0x100,
        UnsupportedSNVT = 0x200,
    }
}
