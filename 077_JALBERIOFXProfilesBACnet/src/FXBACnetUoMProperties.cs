using System;

using JALBERIO.BACnet.Core;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet
{
    /// <summary>
    /// Unit of an analog object; the value holds the BACnet id of the unit.
    /// </summary>
    [Serializable]
    public class Units : FXBACnetProperty, IFXBACnetUoMProperty
    {
        private IBACnetUnit _unit;

        public Units(BACnetProperty bacnetProp) : base(bacnetProp) { }

        IBACnetUnit IFXBACnetUoMProperty.BACnetUnit
        {
            get { return _unit; }
            set { _unit = value; }
        }
    }

    /// <summary>
    /// COV increment (deadband) of an analog object; its range follows the linked item and the
    /// application may override the controller's value.
    /// </summary>
    [Serializable]
    public class COVIncrement : FXBACnetDeviceProperty
    {
        public COVIncrement(BACnetProperty bacnetProp) : base(bacnetProp) { }
    }
}
