/*
 * Finds points in a profile that share a short name or a long name. Validate must run first: it
 * groups every point of every region by each name in two dictionaries, then keeps each group with
 * more than one point. IsValid and the two duplicate lists read what Validate built; before the
 * first call they are null, so IsValid throws.
 */
#region JALBERIO Usings

using JALBERIO.Common.Network.N2;

#endregion

using System;
using System.Collections.Generic;

namespace JALBERIO.FX.Profiles.N2
{
    public class PRNProfileValidator
    {
        /// <summary>
        /// Profile whose regions and points are checked; set once by the constructor.
        /// </summary>
        private readonly IPRNProfile m_oPRNProfile;
        /// <summary>
        /// Maps each short name to all points using it; points from different regions share the
        /// same map.
        /// </summary>
        private Dictionary<string, List<IPRNPoint>> m_oShortNameDictonary;
        private Dictionary<string, List<IPRNPoint>> m_oLongNameDictonary;

        /// <summary>
        /// Each inner list is one group of points sharing a short name, e.g. two points named "T1"
        /// form one group of two.
        /// </summary>
        private IList<IList<IPRNPoint>> m_oDuplicatedShortNameList;
        private IList<IList<IPRNPoint>> m_oDuplicatedLongNameList;
       
        public PRNProfileValidator(IPRNProfile oPRNProfile)
        {
            m_oPRNProfile = oPRNProfile;
        }

        public void Validate()
        {
            // Each call rebuilds all four collections, so results always reflect the profile at
            // the time of the latest call.
            m_oShortNameDictonary = new Dictionary<String, List<IPRNPoint>>();
            m_oLongNameDictonary = new Dictionary<string, List<IPRNPoint>>();

            m_oDuplicatedShortNameList = new List<IList<IPRNPoint>>();
            m_oDuplicatedLongNameList = new List<IList<IPRNPoint>>();

            foreach (IPRNRegion oItem in m_oPRNProfile.Regions)
            {
                
                foreach (IPRNPoint oPoint in oItem.Points)
                {
                    // Check for duplicated ShortNames
                    if (!m_oShortNameDictonary.ContainsKey(oPoint.ShortName))
                        m_oShortNameDictonary.Add(oPoint.ShortName, new List<IPRNPoint>());

                    // A name seen for the first time gets a one-point list, which marks it as a
                    // duplicate only once a second point is added.
                    m_oShortNameDictonary[oPoint.ShortName].Add(oPoint);

                    // Check for duplicated LongNames
                    if (!m_oLongNameDictonary.ContainsKey(oPoint.LongName))
                        m_oLongNameDictonary.Add(oPoint.LongName, new List<IPRNPoint>());

                    m_oLongNameDictonary[oPoint.LongName].Add(oPoint);
                }

            }

            // Only names used by two or more points are reported; a name used once leaves no
            // entry.
            foreach(List<IPRNPoint> oList in m_oShortNameDictonary.Values)
            {
                if (oList.Count > 1)
                    m_oDuplicatedShortNameList.Add(oList);
            }

            foreach (List<IPRNPoint> oList in m_oLongNameDictonary.Values)
            {
                if (oList.Count > 1)
                    m_oDuplicatedLongNameList.Add(oList);
            }
        }

        public bool IsValid
        {
            get
            {
                // True only when neither short nor long names have a duplicate group.
                return m_oDuplicatedShortNameList.Count == 0 && m_oDuplicatedLongNameList.Count == 0;
            }
        }

        public IList<IList<IPRNPoint>> DuplicatedShortNameList
        {
            get { return m_oDuplicatedShortNameList; }
        }

        public IList<IList<IPRNPoint>> DuplicatedLongNameList
        {
            get { return m_oDuplicatedLongNameList; } 
        }


    }
}
