/*
 * Extends the N2 profile, with its seven regions, by a set of custom points and a flag derived
 * from how regions 1 and 2 are filled.
 */
using System;

using JALBERIO.Common.Application;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Profiles.N2
{
    [Serializable]
    public class N2FXProfile : N2Profile, IN2FXProfile
    {
        #region member variables
        /// <summary>
        /// Contains a list of unsupported Network Items (Points) for each region
        /// </summary>
        private IN2CustomPoints m_oN2CustomPoints = new N2CustomPoints();
        #endregion

        #region IN2FXProfile

        public IN2CustomPoints CustomPoints 
        {
            get { return m_oN2CustomPoints; } 
        }
        
        public bool UsingCOS
        {
            get 
            {
                // True as soon as region 1 or region 2 holds at least one point; e.g. region 1
                // empty and region 2 with three points gives true, both empty gives false. A
                // region missing from the dictionary counts as empty.
                bool bUsingCOS = false;
                IN2Region oRegion = null;
                m_oDictRegions.TryGetValue(eN2Type.Region_1, out oRegion);
                if (oRegion != null && oRegion.NumberOfPoints > 0)
                    bUsingCOS = true;
                else
                {
                    m_oDictRegions.TryGetValue(eN2Type.Region_2, out oRegion);
                    if (oRegion != null && oRegion.NumberOfPoints > 0)
                        bUsingCOS = true;
                }

                return bUsingCOS; 
            }
        }
        #endregion
    }
}
