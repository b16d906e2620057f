/*
 * Device property for the location, with no behaviour beyond FXBACnetDeviceProperty.
 */
using System;

using JALBERIO.BACnet.Core;


namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public class Location : FXBACnetDeviceProperty
    {
        public Location(BACnetProperty bacnetProp)
            : base(bacnetProp)
        {
        }
    }
}
