namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Unknown is 0 and comes first.
    /// </summary>
    public enum eCDBApplicationFormat
    {
        Unknown,
        Standalone,
        Intermediate,
        Distributed,

        // Members the callers use under these names.
        eCDBApplicationFormatBacnet = 4,
        FULL = 5,
        Undefined = 6,
        X200_SX_FullVersatility = 7,
        INET_SX_FullVersatility = 8,
        MINI3_SX_FullVersatility = 9,
        STAND_ALONE = Standalone,
        NV_RAMS = 10,
        Switch = 11,
        FLASH_APP = 12,
    }
}
