/*
 * File type IDs 1 to 6; the default 0 names no type.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eJalberioFileTypeID
    {
        Application = 1,
        CommProSkin = 2,
        BuilderExpressSkin = 3,
        Trend = 4,
        Event = 5,
        Firmware = 6,
    }
}
