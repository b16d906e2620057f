/*
 * Holds one N2 region: its enum ID, a name and description derived from that ID, the points
 * assigned to it keyed by network item key, and the capacity limits read from the XML
 * configuration for a device. The name and description are fixed in the constructor, while the
 * capabilities stay null until InitializeRegionCapabilities runs. N2Profile creates one region per
 * eN2Type value from Region_1 to Region_7 and walks their Points to enumerate every point of the
 * profile.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.Profiles.N2
{
    [Serializable]
    public class N2Region : IN2Region
    {
        #region member variables
        private const string K_DEX_REGION_AI = "Analog input";
        private const string K_DEX_REGION_BI = "Binary input";
        private const string K_DEX_REGION_AO = "Analog output";
        private const string K_DEX_REGION_BO = "Binary output";
        private const string K_DEX_REGION_ADF = "Float";
        private const string K_DEX_REGION_ADI = "Integer";
        private const string K_DEX_REGION_BD = "Byte";

        private eN2Type m_eRegionID;
        private string m_strRegionName;
        private string m_strRegionDex;

        /// <summary>
        /// Null until InitializeRegionCapabilities or the internal setter assigns it.
        /// </summary>
        private IN2RegionCapabilities m_oRegionCapabilities;

        /// <summary>
        /// Keyed by the point's Item.Key, so each network item appears at most once per region.
        /// </summary>
        private Dictionary<string, IN2Point>
            m_oDictN2Points = new Dictionary<string, IN2Point>();
        #endregion

        #region object lifecicle
        public N2Region(eN2Type eRegionID)
        {
            m_eRegionID = eRegionID;
            m_strRegionName =  EnumStringConverter.EnumToString<eN2Type>(eRegionID);
            // pGetRegionDex switches on the field m_eRegionID, not on its argument, so the ID must
            // be assigned before this call.
            m_strRegionDex = pGetRegionDex(eRegionID);
        }

        private string pGetRegionDex(eN2Type eRegionID)
        {
            // IDs outside Region_1 to Region_7 fall through the switch and get an empty
            // description.
            string strRegionDex = "";
            switch (m_eRegionID)
            {
                case eN2Type.Region_1:
                    strRegionDex = K_DEX_REGION_AI;
                    break;
                case eN2Type.Region_2:
                    strRegionDex = K_DEX_REGION_BI;
                    break;
                case eN2Type.Region_3:
                    strRegionDex = K_DEX_REGION_AO;
                    break;
                case eN2Type.Region_4:
                    strRegionDex = K_DEX_REGION_BO;
                    break;
                case eN2Type.Region_5:
                    strRegionDex = K_DEX_REGION_ADF;
                    break;
                case eN2Type.Region_6:
                    strRegionDex = K_DEX_REGION_ADI;
                    break;
                case eN2Type.Region_7:
                    strRegionDex = K_DEX_REGION_BD;
                    break;
            }

            return strRegionDex;
        }

        #endregion

        #region IN2Region (IRegion) Interface
        public eN2Type Index
        {
            get { return m_eRegionID; }
        }

        public string Name
        {
            get { return m_strRegionName; }
        }

        /// <summary>
        /// Region description
        /// </summary>
        public string Description
        {
            get { return m_strRegionDex; }
        }

        /// <summary>
        /// Region Capabilities
        /// </summary>
        public IN2RegionCapabilities RegionCapabilities
        {
            get { return m_oRegionCapabilities; }
            internal set { m_oRegionCapabilities = value; }
        }

        /// <summary>
        /// Initialize Region Capabilities providing a Real Device
        /// </summary>
        public void InitializeRegionCapabilities(IDevice oDevice)
        {
            // The configuration singleton supplies the point limit for this region on the given
            // device; each call replaces the previous capabilities, and the value range keeps its
            // defaults.
            int nMaxPointsSupported = XmlConfigurationN2Profile.GetInstance().GetMaxNumOfPointsInRegion(this, oDevice);
            m_oRegionCapabilities = new N2RegionCapabilities(nMaxPointsSupported);
        }

        #endregion

        #region IN2Region members
        /// <summary>
        /// Add a IN2Point within the current region
        /// </summary>
        public void AddPoint(IN2Point oN2Point)
        {
            // Dictionary.Add throws ArgumentException when a point with the same item key is
            // already in the region.
            m_oDictN2Points.Add(oN2Point.Item.Key, oN2Point);
        }

        /// <summary>
        /// Remove a IN2Point within the current region
        /// </summary>
        public void RemovePoint(IN2Point oN2Point)
        {
            // Removal goes by key, so it drops whatever point is stored under that item key; an
            // absent key is ignored.
            m_oDictN2Points.Remove(oN2Point.Item.Key);
        }

        /// <summary>
        /// Query the N2Points stored in the current region
        /// </summary>
        public IEnumerable<IN2Point> Points
        {
            // A live view of the dictionary; removing points while enumerating it throws, which is
            // why the synchronizer gathers unsupported points first and removes them afterwards.
            get { return m_oDictN2Points.Values; }
        }

        public int NumberOfPoints
        {
            get { return m_oDictN2Points.Count; }
        }

        /// <summary>
        /// Returns a point (contained in the current region) with the key provided
        /// </summary>
        public IN2Point GetPoint(string strNetworkItemKey)
        {
            IN2Point oPoint = null;
            m_oDictN2Points.TryGetValue(strNetworkItemKey, out oPoint);
            return oPoint;
        }

        #endregion
    }
}
