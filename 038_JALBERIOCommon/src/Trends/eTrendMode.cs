using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Trends
{
    /// <summary>
    /// Both values are explicit, and EnumAttribute gives the display text.
    /// </summary>
    public enum eTrendMode
    {
        [EnumAttribute("Periodic sample")]
        Periodic_Sample = 0,
        [EnumAttribute("On change")]
        On_Change = 1,

        // Members the callers use under these names.
        BuildInAtCycle = 2,
        StoreInMemory = 3,
    }
}
