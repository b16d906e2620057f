/*
 * File types for FTP transfer, each value fixed explicitly from 0 to 5.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eFTPFileType
    {
        ApplicationByteCode = 0,
        ZippedArea = 1,
        Unused_001 = 2,
        Unused_002 = 3,
        TrendArea = 4,
        EventArea = 5,
    }
}
