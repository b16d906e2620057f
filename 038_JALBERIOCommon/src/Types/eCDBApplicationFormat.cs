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
        X200_SX_FullVersatility = Distributed,
        INET_SX_FullVersatility = Intermediate,
        MINI3_SX_FullVersatility = Standalone,
        STAND_ALONE = Standalone,
        NV_RAMS = 10,
        Switch = 11,
        FLASH_APP = Standalone,
        DISTRIB_2013_FORMAT = Intermediate,
        DISTRIB_2017_FORMAT = Distributed,
        Extended = 13,
        CDBARD_3_0 = 14,
        CDBARD_3_1 = Distributed,
        CDBNotARD = Standalone,
        Export = 17,
        Tool = 18,
        NewCDB = 19,
        Standard = Standalone,
        INTER_VAX = Distributed,
        FX06 = Intermediate,
        MULTIAPP_DB = Intermediate,
        FW2 = Intermediate,
        eCDBApplicationFormat_New = Switch,
        eCDBApplicationFormat_Compact = Standalone,
        DCM = Distributed,
    }
}
