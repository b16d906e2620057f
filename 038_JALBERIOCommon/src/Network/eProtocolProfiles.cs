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
        N2FX = N2Open,
        N2Profile = N2Open,
        BACnetProfile = BACnet,
        N2ASCII = N2Open,
        LON_FT_xA = LON,
        N2 = N2Open,
        BACnetIP = 32,
        LonBACnet = 64,
        LONProfiles = LON,
        Bacnet = BACnet,
        BACNet = BACnet,
        LonWorks = LON,
        LONWorksApplicationLayer = LON,
        BACNET = BACnet,
        BacNET = BACnet,
        Modbus_RTU = 512,
        N2_SA = N2Open,
        BACnet_Profile = BACnet,
        N2_Profile = N2Open,
        LON_Profile = LON,
    }

}
