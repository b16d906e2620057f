/*
 * Base for device-level BACnet properties whose value the application can set instead of the
 * controller. The override flag, set through IFXBACnetDeviceProperty, decides what
 * PresentationValue shows.
 */
using System;

using BACCore = JALBERIO.BACnet.Core;
using JALBERIO.Common.Items;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public abstract class FXBACnetDeviceProperty : FXBACnetProperty, IFXBACnetDeviceProperty
    {
        private bool _appOverride = false;

        public FXBACnetDeviceProperty(BACCore.BACnetProperty bacnetProp) : base(bacnetProp) { }

        /// <summary>
        /// Only an overridden property shows its value; a value of 3 gives "3 (Override
        /// controller)".
        /// </summary>
        internal override string PresentationValue()
        {
        	return ( _appOverride ) 
        		? string.Concat(Value.Value, " (Override controller)")
        		: " (Not override controller)";
        }

        #region IFXBACnetDeviceProperty

        bool IFXBACnetDeviceProperty.ApplicationOverride
        {
            set { _appOverride = value; }
            get { return _appOverride; }
        }
        #endregion
    }
}
