namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Poll modes with fixed numeric codes. Keep the explicit values if members are added.
    /// </summary>
    public enum eMode 
    {
        NoPoll = 0x00,
        Cov = 0x01,
        Slow = 0x02,
        Fast = 0x03,
        Cos = 0x04
    }

    public enum eProtocolCommand
    {
        Write = 0x00,
        Override = 0x01,
        Read = 0x02,
        Disable = 0x03
    }
}
