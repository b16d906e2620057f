/*
 * BACnet property for the UTC offset that can be linked to an item, with no behaviour beyond
 * FXBACnetItemProperty.
 */
using System;

using BACCore = JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public class UTCOffset : FXBACnetItemProperty
    {
        public UTCOffset(BACCore.BACnetProperty bacnetProp)
            : base(bacnetProp)
        {
        }
    }
}
