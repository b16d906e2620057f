/*
 * Collects gateway devices keyed by address and enumerates them over the dictionary's values.
 * GetItem returns the device already held for an address, recording the extra user name on it, or
 * else creates and stores a new one, so several names at one address share a device. The other
 * helpers total the new gateway objects and find old objects by global key.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.GatewayConverter
{
    class GwDevices : IEnumerable<GwDevice>
    {
        Dictionary<int, GwDevice> m_oDictGwDevices = new Dictionary<int, GwDevice>();

        internal int GetNewGwObjectsCount()
        {
            int nNewGwObjectsCount = 0;
            foreach (GwDevice oGwDevice in this)
            {
                nNewGwObjectsCount += oGwDevice.NewAppObjects.Count;
            }
            return nNewGwObjectsCount;
        }

        /// <summary>
        /// When the address exists, strDeviceName is ignored and only the user name is recorded.
        /// </summary>
        internal GwDevice GetItem(int    nAddress,
                                  string strDeviceName,
                                  string strUserName)
        {
            GwDevice oGwDevice = null;
            m_oDictGwDevices.TryGetValue(nAddress, out oGwDevice);
            if (oGwDevice != null)
            {
                oGwDevice.AddUserName(strUserName);
                return oGwDevice;
            }
            oGwDevice = new GwDevice(nAddress, strDeviceName, strUserName);
            m_oDictGwDevices.Add(nAddress, oGwDevice);
            return oGwDevice;
        }

        /// <summary>
        /// Linear search over every device's old objects; returns the first match or null.
        /// </summary>
        internal AppObject GetOldGatewayObject(string strObjectKey)
        {
            foreach (GwDevice oGwDevice in this)
            {
                foreach (AppObject oAppObject in oGwDevice.OldAppObjects)
                {
                    if (oAppObject.GlobalKey == strObjectKey)
                    {
                        return oAppObject;
                    }
                }
            }
            return null;
        }


        #region IEnumerable<GwDevice> Members

        /// <summary>
        /// Order follows the dictionary's values, which is not guaranteed to be insertion order.
        /// </summary>
        public IEnumerator<GwDevice> GetEnumerator()
        {
            return m_oDictGwDevices.Values.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_oDictGwDevices.Values.GetEnumerator();
        }

        #endregion
    }
}
