using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Defines the valid types for a point.
    /// </summary>
    public enum N2Types
    {
        /// <summary>
        /// MinValue and MaxValue cover only Region_1 to Region_7, which is 1 to 7. A range check
        /// between them rejects Record (100).
        /// </summary>
        MinValue = Region_1,
        [EnumAttribute("AI")]
        Region_1 = 1,
        [EnumAttribute("BI")]
        Region_2,
        [EnumAttribute("AO")]
        Region_3,
        [EnumAttribute("BO")]
        Region_4,
        [EnumAttribute("ADF")]
        Region_5,
        [EnumAttribute("ADI")]
        Region_6,
        [EnumAttribute("BDI")]
        Region_7,
        /// <summary>
        /// Record sits at 100, outside the MinValue to MaxValue range, so check for it separately.
        /// </summary>
        [EnumAttribute("Custom Point")]
        Record = 100,
        MaxValue = Region_7,

        // Members the callers use under these names.
        ArrayType = 101,
    }

}
