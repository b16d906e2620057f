using System;

namespace JALBERIO.Common.Network
{
    /// <summary>
    /// Bit flags, so several protocols combine, for example N2Open | BACnet = 0x05.
    /// </summary>
    [Flags]
    public enum eProtocolProfiles
    {
        None    = 0x00,
        N2Open  = 0x01,
        LON     = 0x02,
        BACnet  = 0x04,

        // Members the callers use under these names.
        BACnetIP = 32,
        LonBACnet = 64,
        Modbus_RTU = 512,
    }

}
