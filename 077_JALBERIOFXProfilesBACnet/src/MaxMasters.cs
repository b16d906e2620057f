/*
 * Device property for the maximum number of masters, with its value limited to 1 to 127 and a
 * default of 127.
 */
using System;

using JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public class MaxMasters : FXBACnetDeviceProperty
    {
        #region Constants

        /// <summary>
        /// The default equals MAX_VALUE, so it falls in the 1 to 127 range.
        /// </summary>
        private const byte DEFAULT_VALUE = MAX_VALUE;
        private const byte    MAX_VALUE = 127;
        private const byte    MIN_VALUE = 1;

        #endregion

        public MaxMasters(BACnetProperty bacnetProp) : base(bacnetProp)
        {
            // The limits are passed to the value object as decimal strings, for example "127" for
            // both the default and the maximum.
            Value._setDefault(DEFAULT_VALUE.ToString());
            Value._setMax(MAX_VALUE.ToString());
            Value._setMin(MIN_VALUE.ToString());
        }
    }
}
