/*
 * Reliability property that can be linked to an item. Its value starts as the undefined marker
 * "-1", so it shows as "Disabled" until it is changed or explicitly linked.
 */
using System;

using BACCore = JALBERIO.BACnet.Core;

using FXIf = JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public class Reliability : FXBACnetItemProperty
    {
        public Reliability(BACCore.BACnetProperty bacnetProp) : base(bacnetProp)
        {
            this.Value.Value = UNDEFINED_VALUE;
        }
    }
}
