/*
 * Lists CDB application formats. Unknown through Distributed are 0 to 3, and the explicit values
 * from 4 leave gaps at 7 to 9, 12, 15 and 16.
 */
namespace JALBERIO.Common.Types
{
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
        NV_RAMS = 10,
        Switch = 11,
        Extended = 13,
        CDBARD_3_0 = 14,
        Export = 17,
        Tool = 18,
        NewCDB = 19,
    }
}
