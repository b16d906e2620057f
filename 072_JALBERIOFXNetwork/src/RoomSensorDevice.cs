/*
 * Represents a room sensor application object as a network node whose address is kept in the
 * object's attribute named "PhisicalAddress". Built from the object, it reads that attribute into
 * the base address; built from a key, it stays unbound until Bind looks the key up among the app
 * objects of the device application named by the parent node's reference key. DoSetAddress writes
 * addresses back into the attribute as a value of the attribute's own type, and the attribute
 * lookup is cached once found.
 */
using System;

using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Network
{
    internal class RoomSensorDevice : NetworkDevice
    {
        IAppObject m_oAppObject = null;

        IAttribute m_oAddressAttribute = null;

        internal RoomSensorDevice(INetworkDevice oParentDevice, String strReferenceKey)
            : base(oParentDevice, strReferenceKey)
        {
        }

        internal RoomSensorDevice(INetworkDevice oParentDevice, IAppObject oAppObject)
            : base(oParentDevice, oAppObject.Key)
        {
            m_oAppObject = oAppObject;

            // The object must carry the address attribute, or this dereferences null. A
            // non-numeric value gives 255, while a numeric value outside 0 to 255 makes
            // Convert.ToByte throw.
            INumericValue oValue = _AddressAttribute.Value as INumericValue;
            if(oValue == null)
                m_nAddress = 255;
            else
                m_nAddress = Convert.ToByte(oValue.ToNumeric());
        }

        #region INetworkDevice Members


        public override object BoundObject
        {
            get { return m_oAppObject; }
        }

        public override Byte MinAddress
        {
            get
            {
                return 191;
            }
        }

        public override eNetworkDeviceType DeviceType
        {
            get { return eNetworkDeviceType.RoomSensor; }
        }

        public override string Name
        {
            get
            {
                if (m_oAppObject == null)
                    return null;
                return m_oAppObject.UserName;
            }
        }

        protected override void DoSetAddress(Byte nAddress)
        {
            // Before Bind on a key-only node there is no object to write to, so the address stays
            // only in the base class.
            if (m_oAppObject == null)
                return;

            // The byte goes through text so the attribute type builds its own value: address 192
            // becomes CreateValue("192").
            _AddressAttribute.Value = _AddressAttribute.Type.CreateValue(nAddress.ToString());
        }

        #endregion

        #region INetworkDevice Members


        public override void Bind(IApplication oApplication)
        {
            String strDeviceApplicationKey = m_oParentNetworkDevice.ReferenceKey;
            // Sensors belong to the device application whose key is the parent node's reference
            // key, so the parent must be bound to such an application.
            IDeviceApplication oDeviceApplication = oApplication.DeviceApplications[strDeviceApplicationKey];

            foreach (IAppObject oAppObject in oDeviceApplication.AppObjects)
            {
                if (oAppObject.Key == m_strReferenceKey)
                {
                    m_oAppObject = oAppObject;
                    // Pushes the address stored before binding onto the object; with duplicate
                    // keys the last match wins.
                    DoSetAddress(m_nAddress);
                }
            }
        }

        private IAttribute _AddressAttribute
        {
            get
            {
                // Only a found attribute is cached; if none matches, every access searches again
                // and returns null.
                if (m_oAddressAttribute == null)
                {
                    foreach (IAttribute oAttribute in m_oAppObject.Attributes)
                    {
                        if (String.Compare(oAttribute.Name, "PhisicalAddress", true) == 0)
                        {
                            m_oAddressAttribute = oAttribute;
                            break;
                        }
                    }
                }
                return m_oAddressAttribute;
            }
        }

        #endregion
    }
}
