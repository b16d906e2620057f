using System;
using System.Collections.Generic;

using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Application;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Profiles.N2
{
    [Serializable]
    public class N2Profile : IN2Profile, ICloneable
    {
        #region member variables
        protected Dictionary<eN2Type, IN2Region> m_oDictRegions
            = new Dictionary<eN2Type, IN2Region>();
        #endregion

        /// <summary>
        /// Creates one region for each eN2Type value from 1 up to BinData. The enum values must
        /// therefore run without gaps from 1, with BinData last. A value outside that range gets no
        /// region, and GetN2Region returns null for it.
        /// </summary>
        public N2Profile()
        {
            // virtual points region instantiation

            for (int i = 1; i <= (int)eN2Type.Region_7; i++)
            {
                eN2Type eType = (eN2Type)i;
                m_oDictRegions.Add(eType, new N2Region(eType));
            }
        }

        #region IProtocolProfile
        public eProtocolProfiles Type
        { 
            get { return eProtocolProfiles.N2Open; }
        }
        #endregion

        #region ISynchronizableProtocolProfile
        public void Synchronize(IApplication data)
        {
            // Defaults to the N2Open synchronizer. The overload lets callers supply another one.
            Synchronize(data, new N2OpenSynchronizer());
        }

        public void Synchronize(IApplication data, IProtocolSynchronizer<IApplication> synchronizer)
        {
            // Synchronize the profile according to the synchronizer
            synchronizer.Synchronize(this, data);
        }
        #endregion

        #region ICloneable
        /// <summary>
        /// Creates a new object that is a copy of that IN2Profile object
        /// </summary>
        /// <returns>A new object that is a copy of this IN2Profile Object</returns>
        public object Clone()
        {
            return CloningUtility.Clone<IN2Profile>(this);
        }
        #endregion

        #region IN2Profile Interface
        /// <summary>
        /// Returns the IN2Point joined from the network item key
        /// </summary>
        public IN2Point GetPointFromKey(string strNetworkItemKey)
        {
            // Keys are unique within a region but are not checked across regions. The first region
            // found that holds the key wins, and null is returned when none does.
            foreach (IN2Region region in Regions)
            {
                IN2Point oPoint = region.GetPoint(strNetworkItemKey);
                if (oPoint != null)
                    return oPoint;
            }

            return null;
        }

        /// <summary>
        /// Regions property
        /// </summary>
        public IEnumerable<IN2Region> Regions
        {
            get { return m_oDictRegions.Values; }
        }

        /// <summary>
        /// Get the Region from eN2Type
        /// </summary>
        public IN2Region GetN2Region(eN2Type eRegionID)
        {
            IN2Region oRegion = null;
            this.m_oDictRegions.TryGetValue(eRegionID, out oRegion);
            return oRegion;
        }

        /// <summary>
        /// Get the Region from strRegionName
        /// </summary>
        public IN2Region GetN2Region(string strRegionName)
        {
            foreach (IN2Region region in this.m_oDictRegions.Values)
            {
                // The comparison ignores case and uses the region name taken from the enum's
                // attribute text. The first match is returned.
                if (string.Compare(region .Name, strRegionName, true)  == 0)
                    return region;

            }

            return null;
        }
        #endregion

        /// <summary>
        /// The region of the given N2 point type (N2Types and eN2Type number the regions alike).
        /// </summary>
        public IN2Region GetRegionFromIndex(N2Types eRegionIndex)
        {
            return GetN2Region((eN2Type)eRegionIndex);
        }

        /// <summary>
        /// Position of the point with the given key among all the profile's points, -1 when none.
        /// </summary>
        public int GetPointPosition(string strPointKey)
        {
            int nPosition = 0;
            foreach (IN2Point oPoint in AllN2Points)
            {
                if (((N2Point)oPoint).PointKey == strPointKey)
                    return nPosition;
                nPosition++;
            }
            return -1;
        }

        public IN2Point GetPointFromShortName(string strShortName)
        {
            foreach (IN2Point oPoint in AllN2Points)
            {
                if (oPoint.ShortName == strShortName)
                    return oPoint;
            }
            return null;
        }

        public IN2Point GetPointFromLongName(string strLongName)
        {
            foreach (IN2Point oPoint in AllN2Points)
            {
                if (oPoint.LongName == strLongName)
                    return oPoint;
            }
            return null;
        }

        /// <summary>
        /// Initialize the regions capabilities for the real device
        /// </summary>
        public void InitializeRegionsCapabilities(IDevice oDevice)
        {
            // Run this before reading any RegionCapabilities, because each region's capabilities
            // are null until then.
            foreach(IN2Region oRegion in this.Regions)
            {
                oRegion.InitializeRegionCapabilities(oDevice);
            }
        }

        /// <summary>
        /// Iterates over each IN2Points in every IN2Region 
        /// </summary>
        public IEnumerable<IN2Point> AllN2Points
        {
            get
            {
                // This is lazy and walks the live dictionaries. Adding or removing points during
                // enumeration throws, so collect the points first and change them afterwards, as
                // N2OpenSynchronizer does.
                foreach (var oN2Region in this.m_oDictRegions.Values)
                {
                    foreach (var oN2Point in oN2Region.Points)
                        yield return oN2Point;
                }
            }
        }
    }
}
