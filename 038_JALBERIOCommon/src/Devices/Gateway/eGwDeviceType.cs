using System.Xml.Schema;

using JALBERIO.Common.Items;



namespace JALBERIO.Common.Devices.Gateway
{
    /// <summary>
    /// N2Open is 0 and therefore the default value of an unset eGwDeviceType field.
    /// </summary>
    public enum eGwDeviceType
    {
        N2Open,                                     
        Sys91,

        // Members the callers use under these names.
        NoDevice = 6,
        BACnet = 7,
    }
}
