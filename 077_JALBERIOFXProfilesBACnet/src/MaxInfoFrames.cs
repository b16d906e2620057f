using System;

using JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public class MaxInfoFrames : FXBACnetDeviceProperty
    {
        #region Constants 

        /// <summary>
        /// The default of 0 lies below MIN_VALUE, so it does not fall in the 1 to 255 range.
        /// </summary>
        private const byte  DEFAULT_VALUE = 0;
        private const byte      MAX_VALUE = 255;
        private const byte      MIN_VALUE = 1;

        #endregion

        public MaxInfoFrames(BACnetProperty bacnetProp) : base(bacnetProp)
        {
            Value._setDefault(DEFAULT_VALUE.ToString());
            Value._setMax(MAX_VALUE.ToString());
            Value._setMin(MIN_VALUE.ToString());
        }
    }
}
