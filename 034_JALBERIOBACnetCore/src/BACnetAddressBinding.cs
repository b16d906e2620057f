/*
 * Pairs a device object identifier with the BACnetAddress it is reached at; both are plain virtual
 * get/set properties with no checks.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    /// <summary>
    /// Internal Object to Device.
    /// </summary>
    [Serializable()]
    public class BACnetAddressBinding
    {
        private UInt32 _DeviceObjectIdentifier;
        /// <summary>
        /// Stays null until assigned; nothing here creates the BACnetAddress.
        /// </summary>
        private BACnetAddress _DeviceAddress;

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual UInt32 DeviceObjectIdentifier
        {
            get { return this._DeviceObjectIdentifier; }
            set { this._DeviceObjectIdentifier = value; }
        }

        /// <summary>
        /// Accessor Method.
        /// </summary>
        public virtual BACnetAddress DeviceAddress
        {
            get { return this._DeviceAddress; }
            set { this._DeviceAddress = value; }
        }
    }
}
