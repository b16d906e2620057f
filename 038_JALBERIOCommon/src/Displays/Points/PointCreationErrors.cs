using System;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// Enumerative type containing the list of cannot-create-item errors
    /// that could be raised during point creation
    /// </summary>
    [Flags]
    public enum PointCreationErrors
    {
        /// <summary>
        /// Zero value meaning no flag set; test with HasFlag or bit masks.
        /// </summary>
        NoErrors = 0,
        
        /// <summary>
        /// Each following value shifts the previous one left, so every error takes its own bit: 1,
        /// 2, 4, 8, 16 and so on.
        /// </summary>
        ExceedingN1Limits = 0x0001,
        ExceedingN2Limits = ExceedingN1Limits << 1,
        ExceedingN4Limits = ExceedingN2Limits <<1,
        ExceedingFloatLimits = ExceedingN4Limits <<1,
        ExceedingLogicLimits = ExceedingFloatLimits << 1,
        ExceedingNumberOfPointsOnPage = ExceedingLogicLimits << 1,
        ExceedingPageRowLimits = ExceedingNumberOfPointsOnPage << 1,
        OvelappingPoints = ExceedingPageRowLimits << 1,
        /// <summary>
        /// Highest bit, 0x0100; add new errors after it to keep existing values.
        /// </summary>
        UnsupportedSNVT = OvelappingPoints << 1,

        // Members the callers use under these names.
        None = 512,
        NoRoom = 1024,
        AlreadyExists = 2048,
        BackgroundNotEmpty = 4096,
        NoAccessRight = 8192,
        NoAccount = 16384,
        NoBackground = 32768,
        ReadOnly = 65536,
        ElementMaxNbrReached = 131072,
        NotAllowed = 262144,
    }
}
