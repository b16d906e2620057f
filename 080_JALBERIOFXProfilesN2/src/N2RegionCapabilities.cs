/*
 * Immutable limits for one region: a maximum point count plus a fixed value range of 0 to 254.
 */
using System;

using JALBERIO.Common.Network.N2;

namespace JALBERIO.FX.Profiles.N2
{
    [Serializable]
    internal class N2RegionCapabilities : IN2RegionCapabilities
    {
        #region Member variables
        private int m_nMinValueSupported = 0;
        private int m_nMaxPointsSupported = 255;
        private int m_nMaxValueSupported = 254;
        #endregion

        #region object lifecicle

        internal N2RegionCapabilities() { }

        /// <summary>
        /// Only the point limit comes from the caller; MinValueSupported and MaxValueSupported keep
        /// 0 and 254, and the parameterless constructor keeps 255 points.
        /// </summary>
        internal N2RegionCapabilities(int nMaxPointsSupported)
        {
            m_nMaxPointsSupported = nMaxPointsSupported;
        }
        #endregion

        #region IN2RegionCapabilities
        public int MaxPointsSupported
        {
            get { return m_nMaxPointsSupported; }
        }

        public int MinValueSupported
        {
            get { return m_nMinValueSupported; }
        }

        public int MaxValueSupported
        {
            get { return m_nMaxValueSupported; }
        }
        #endregion
    }
}
