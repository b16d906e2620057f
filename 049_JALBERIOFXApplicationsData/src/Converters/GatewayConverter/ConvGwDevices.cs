/*
 * Holds the gateway devices of one conversion, keyed by bus address, so every device entry with
 * the same address, from any gateway object, resolves to one shared device. The converter
 * enumerates it twice: once to write device nodes and once to pair each device with its parsed
 * model.
 */
using System.Collections.Generic;
using JALBERIO.Utilities.DesignByContract;
using System.Collections;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    class ConvGwDevices : IEnumerable<ConvGwDevice>
    {
        #region Private members
        private Dictionary<int, ConvGwDevice> m_oDictGwDevices = new Dictionary<int, ConvGwDevice>();
        #endregion

        #region Methods
        /// <summary>
        /// The converter uses this sum of every device's NewAppObjects to update the stored object
        /// count.
        /// </summary>
        internal int GetNewGwObjectsCount()
        {
            int nCount = 0;

            foreach (ConvGwDevice oGwDevice in this)
            {
                nCount += oGwDevice.NewAppObjects.Count;
            }

            return nCount;
        }

        /// <summary>
        /// For a known address, the given device name is ignored and only the user name is
        /// recorded; the caller compares device names itself. For a new address, a device is built,
        /// and its constructor throws on an unknown name before anything is stored.
        /// </summary>
        internal ConvGwDevice GetItem(int nAddress, string strDeviceName, string strUserName)
        {
            ConvGwDevice oGwDevice = null;

            m_oDictGwDevices.TryGetValue(nAddress, out oGwDevice);

            if (oGwDevice != null)
            {
                oGwDevice.AddUserName(strUserName);
                return oGwDevice;
            }
            else
            {
                oGwDevice = new ConvGwDevice(nAddress, strDeviceName, strUserName);
                m_oDictGwDevices.Add(nAddress, oGwDevice);
                return oGwDevice;
            }
        }

        /// <summary>
        /// This is a linear search that returns the first old object with that global key, or null.
        /// An object shared by several devices is found under whichever device the enumeration
        /// reaches first.
        /// </summary>
        internal ConvAppObject GetOldGatewayObject(string strObjectKey)
        {
            foreach (ConvGwDevice oDevice in this)
            {
                foreach (ConvAppObject oObj in oDevice.OldAppObjects)
                {
                    if (oObj.GlobalKey == strObjectKey)
                        return oObj;
                }
            }

            return null;
        }
        #endregion

        #region IEnumerable<ConvGwDevice> Members

        public IEnumerator<ConvGwDevice> GetEnumerator()
        {
            return this.m_oDictGwDevices.Values.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.m_oDictGwDevices.Values.GetEnumerator();
        }

        #endregion
    }
}
