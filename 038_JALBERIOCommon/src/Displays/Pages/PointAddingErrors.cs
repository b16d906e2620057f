/*
 * Flags for the problems found when adding a point to a page. Each member is a distinct power of
 * two, so results combine with bitwise OR and are tested with a bitwise AND. NoErrors is 0, so an
 * empty result means no problems.
 */
using System;

namespace JALBERIO.Common.Displays.Pages
{
    [Flags]
    public enum PointAddingErrors
    {
        NoErrors            = 0,
        /// <summary>
        /// The values 1 to 0x0200 double in order, and the members after them keep doubling from
        /// 1024 up to 1073741824 (2^30), which still fits in an int.
        /// </summary>
        TooManyN1Point      = 1,
        TooManyN2Point      = 2,
        TooManyN4Point      = 4,
        TooManyFloatPoint   = 8,
        TooManyLogicPoint   = 0x0010,
        PointOutOfPage      = 0x0020,
        TheRowIsInUse       = 0x0040,
        PointOverlapped     = 0x0080,
        TooManyPointsOnPage = 0x0100,
        UnsupportedSNVT     = 0x0200,

        // Members the callers use under these names.
        LOCATION_OCCUPIED = 1024,
        SUPERPOSITION = 2048,
        /// <summary>
        /// None is the single bit 4096, not zero, so a check for no errors has to compare with
        /// NoErrors.
        /// </summary>
        None = 4096,
        INFOPOINT_IS_NULL = 8192,
        MAX_POINTS_ON_PAGE_REACHED = 16384,
        OUT_OF_ROW_RANGE = 32768,
        MAX_ENUM_POINTS_REACHED = 65536,
        MAX_FLOAT_POINT_REACHED = 131072,
        MAX_N1_POINTS_REACHED = 262144,
        MAX_N2_POINTS_REACHED = 524288,
        MAX_N4_POINTS_REACHED = 1048576,
        NoRoom = 2097152,
        TooMuchPoints = 4194304,
        AlreadyExists = 8388608,
        BackgroundNotEmpty = 16777216,
        NoAccessRight = 33554432,
        NoAccount = 67108864,
        NoBackground = 134217728,
        ReadOnly = 268435456,
        ElementMaxNbrReached = 536870912,
        NotAllowed = 1073741824,
    }
} //End of PointAddingErrors enum...
