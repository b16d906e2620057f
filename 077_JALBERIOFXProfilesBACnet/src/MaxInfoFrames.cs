/*
 * Device property for the maximum number of info frames, with its value limited to 1 to 255.
 */
using System;

using JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public class MaxInfoFrames : FXBACnetDeviceProperty
    {
        #region Constants 

        /// <summary>
        /// The default equals MIN_VALUE, so it falls in the 1 to 255 range.
        /// </summary>
        private const byte  DEFAULT_VALUE = MIN_VALUE;
        private const byte      MAX_VALUE = 255;
        private const byte      MIN_VALUE = 1;

        #endregion

        public MaxInfoFrames(BACnetProperty bacnetProp) : base(bacnetProp)
        {
            // The default, maximum and minimum are passed to the value object as decimal strings,
            // for example "255" for the maximum.
            Value._setDefault(DEFAULT_VALUE.ToString());
            Value._setMax(MAX_VALUE.ToString());
            Value._setMin(MIN_VALUE.ToString());
        }
    }
}
