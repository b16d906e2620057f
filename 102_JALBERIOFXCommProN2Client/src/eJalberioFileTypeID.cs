namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Explicit values from 1 upward; zero is not a valid file type.
    /// </summary>
    public enum eJalberioFileTypeID
    {
        Application = 1,
        CommProSkin = 2,
        BuilderExpressSkin = 3,
        Trend = 4,
        Event = 5,
        Firmware = 6,

        // Members the callers use under these names.
        APPLICATION = Application,
        COMM = CommProSkin,
        DESIGN = BuilderExpressSkin,
        KERNEL = Firmware,
        FILE_ID_WORDS_APPLICATION = Application,
        FILE_ID_WORDS_SKIN_COMM_PRO = CommProSkin,
        FILE_ID_WORDS_SKIN_XPRESS = BuilderExpressSkin
    }
}
