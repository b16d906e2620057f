/*
 * Services numbered 0 to 6, from hex mode to sequential firmware download.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eServicesList
    {
        HexMode = 0,
        FileSystem = 1,
        FileTransfer = 2,
        PassThru = 3,
        Trends = 4,
        Events = 5,
        SeqFwDownload = 6
    }
}
