/*
 * BACnet property for daylight saving status that can be linked to an item, with no behaviour
 * beyond FXBACnetItemProperty.
 */
using System;

using BACCore = JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public class DaylightSavingStatus : FXBACnetItemProperty
    {
        public DaylightSavingStatus(BACCore.BACnetProperty bacnetProp)
            : base(bacnetProp)
        {
        }
    }
}
