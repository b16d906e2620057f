/*
 * Represents a network item placed in an N2 region as a point with long and short names and an
 * object number, from which the PRN number is derived. The constructor asserts that the item is
 * not null, and Item and PointKey read through the wrapped item. UpdateItem looks the item up
 * again by its key and keeps the new item only if it still fits the point's region. It fits when
 * the native N2 region of its type equals the region index. It also fits when it is a single-bit
 * item whose supported regions, as the profile configuration reports them for the main device,
 * include this region by name.
 */
using System;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.N2;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Profiles.N2
{
    [Serializable()]
    public class N2Point : IN2Point, IPoint
    {
        public N2Point(INetworkItem oNetworkItem)
        {
            Check.Assert(oNetworkItem != null,"Parameter \"oNetworkItem\" cannot be null");
            m_oNetworkItemWrapper.Object = oNetworkItem;
        }

        public string LongName
        {
            get
            {
                return m_strLongName;
            }
            set
            {
                m_strLongName = value;
            }
        }

        public string ShortName
        {
            get
            {
                return m_strShortName;
            }
            set
            {
                m_strShortName = value;
            }
        }

        public ushort ObjectNumber
        {
            get
            {
                return m_nObjectNumber;
            }
            set
            {
                m_nObjectNumber = value;
            }
        }

        public ushort PRNNumber
        {
            get
            {
                // Adds one, so object number 6 gives 7 and 7 gives 8, where 7 | 1 would stay 7;
                // with the default unchecked cast, 65535 wraps to 0.
                return (ushort)((this.ObjectNumber) + 1); // DO NOT CONVERT TO A BITWISE OPERATION ("ObjNum | 1"). ONLY GENERATES THE CORRECT VALUE IF VALUE IS EVEN!
            }

        }

        public IN2Region Region
        {
            get
            {
                return m_oN2Region;
            }
            set
            {
                m_oN2Region = value;
            }
        }

        /// <summary>
        /// The point key of the network item the point exposes.
        /// </summary>
        public string PointKey
        {
            get { return m_oNetworkItemWrapper.Object.PointKey; }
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

        public bool UpdateItem(IKeyRetriever oKeyRetriver, IDevice oMainDevice)
        {
            string strItemKey = m_oNetworkItemWrapper.Object.Key;

            INetworkItem oNetworkItem = oKeyRetriver.GetItem(strItemKey) as INetworkItem;
            if (oNetworkItem == null)
            {
                return false;
            }

            // Region must be set before this call because its Index and Name are read here; a
            // native-region match accepts the item without consulting the configuration.
            if (oNetworkItem.Type.TypeInfo.N2NativeRegion != (int)this.Region.Index)
            {
                // If the item is a single bit it can go into a region. If it's not a single bit it's not allowed into a region.
                bool bSupportedRegion = false;
                if (oNetworkItem.Direction == JALBERIO.Common.Items.eDirection.Single)
                {
                    string[] oRegions = XmlConfigurationN2Profile.GetInstance().GetRegionsSupportedByItem(oNetworkItem, oMainDevice);
                    foreach (string strRegionName in oRegions)
                    {
                        // Region names are compared case-insensitively, so a supported name that
                        // differs only in letter case still counts as a match.
                        if (String.Compare(strRegionName, this.Region.Name, true) == 0)
                        {
                            //User selected region and our region matches, yes!
                            bSupportedRegion = true;
                            break;
                        }
                    }
                }
                if (bSupportedRegion == false)
                {
                    return false;
                }
            }

            // Reached only when the key resolved and the region check passed; every false return
            // leaves the previously wrapped item in place.
            m_oNetworkItemWrapper.Object = oNetworkItem;

            return true;
        }

        private bool m_bOnTheNetwork;
        private ushort m_nObjectNumber;
        private IN2Region m_oN2Region;
        private readonly CloneByRefWrapper<INetworkItem> m_oNetworkItemWrapper = new CloneByRefWrapper<INetworkItem>();
        private string m_strLongName = String.Empty;
        private string m_strShortName = String.Empty;
    }
}
