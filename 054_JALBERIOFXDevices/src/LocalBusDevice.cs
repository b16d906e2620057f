/*
 * Base class for bus devices that holds a name, a key and an integer address. The address starts
 * at -1 and is changed only through its setter. The class is serializable, so derived serializable
 * devices carry these three values.
 */
using System;

using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Devices
{
    [Serializable()]
    public abstract class LocalBusDevice : ILocalBusDevice
    {
        private int m_Address;
        private string m_Name;
        private string m_Key;

        public LocalBusDevice(string sName, string sKey)
        {
            m_Name = sName;
            m_Address = -1;
            m_Key = sKey;
        }

        public int Address
        {
            get { return m_Address; }
            set { m_Address = value; }
        }

        public string Key
        {
            get { return m_Key; }
            set { m_Key = value; }
        }

        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }
    }

}
