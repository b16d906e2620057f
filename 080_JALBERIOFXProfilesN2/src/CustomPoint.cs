/*
 * Wraps a network item as a point that carries an on-network flag and a record identifier. The
 * item is set at construction and afterwards replaced only by UpdateItem. UpdateItem looks the
 * item up again by its key and accepts the result only when the N2 profile configuration knows its
 * type and marks that type as on the network.
 */
using System;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.N2;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Profiles.N2
{
    [Serializable()]
    public class CustomPoint : ICustomPoint, IPoint
    {
        internal CustomPoint(INetworkItem oNetworkItem)
        {
            m_oNetworkItemWrapper.Object = oNetworkItem;
        }

        public INetworkItem Item
        {
            get
            {
                return m_oNetworkItemWrapper.Object;
            }
        }

        public bool OnTheNetwork
        {
            get
            {
                return m_bOnTheNetwork;
            }
            set
            {
                m_bOnTheNetwork = value;
            }
        }

        public string RecordID
        {
            get
            {
                return m_strRecordID;
            }
            set
            {
                m_strRecordID = value;
            }
        }

        /// <summary>
        /// Returns false and keeps the current item when the key no longer resolves to a network
        /// item, when its type has no N2 struct entry, or when that entry is marked off the
        /// network.
        /// </summary>
        public bool UpdateItem(IKeyRetriever oKeyRetriver, IDevice oMainDevice)
        {
            string strItemKey = m_oNetworkItemWrapper.Object.Key;
            INetworkItem oCurrentNetworkItem = m_oNetworkItemWrapper.Object;

            INetworkItem oNetworkItem = oKeyRetriver.GetItem(strItemKey) as INetworkItem;
            if (oNetworkItem == null)
            {
                return false;
            }

            IN2StructItemInfo oItemInfo = XmlConfigurationN2Profile.GetInstance().GetN2StructItemInfo(oNetworkItem.Type);
            if (oItemInfo == null)
            {
                return false;
            }
            if (oItemInfo.IsOnTheNetwork == false)
            {
                return false;
            }

            m_oNetworkItemWrapper.Object = oNetworkItem;

            return true;
        }

        private bool m_bOnTheNetwork;
        private readonly CloneByRefWrapper<INetworkItem> m_oNetworkItemWrapper = new CloneByRefWrapper<INetworkItem>();
        /// <summary>
        /// Starts as an empty string, so RecordID returns null only if a caller has set it to null.
        /// </summary>
        private string m_strRecordID = "";
    }
}
