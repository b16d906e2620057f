using System;
using System.Collections.Generic;

using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Profiles.LON
{
    #region LONProfileHelper

    internal class LONProfileHelper : ILONProfileHelper
    {
        private const int K_INVALID_LON_INDEX = 0xFFFF;
        private const char CP_SELFDOC_SEPARATOR = ',';
        private const char CP_SELECTOR_SEPARATOR = '.';
        private const string CP_SELFDOC_FLAG = "\\x80";
        private ILONProfile m_oLONProfile;
        private JALBERIO.Common.UoM.eMeasureSystem m_eMeasureSystem;

        #region Constructors

        /// <summary>
        /// ILONProfileHelper constructor.
        /// </summary>
        /// <param name="oLONProfile">The associated LON profile.</param>
        /// <param name="MeasureSystem">The active measure system for the profile.</param>
        internal LONProfileHelper(ILONProfile oLONProfile, JALBERIO.Common.UoM.eMeasureSystem MeasureSystem)
        {
            m_oLONProfile = oLONProfile;
            m_eMeasureSystem = MeasureSystem;
        }

        #endregion


        #region Public Methods

        /// <summary>
        /// Gets the NVItem(ILONNetworkNV) whose Key is equal to the given point key.
        /// </summary>
        /// <param name="pointKey">The key of the item you want to retrieve.</param>
        /// <returns>If found the ILONNetworkNV that matches the given key or null if not found.</returns>
        public ILONNetworkNV GetLONNetworkNVFromPointKey(string pointKey)
        {
            // NetworkItem is not checked for null here, unlike GetLONNetworkItemFromPointKey, so
            // every NV in the profile must have a linked item.
            foreach (ILONNetworkNV oLonNV in m_oLONProfile.NVItems)
            {
                if (oLonNV.NetworkItem.Key == pointKey)
                    return oLonNV;
            }

            return null;
        }

        /// <summary>
        /// Get the ILONNetworkCP whose Key is equal to the given point key.
        /// </summary>
        /// <param name="pointKey">The key of the item you want to retrieve.</param>
        /// <returns>If found the ILONNetworkCP that matches the given key or null if not found.</returns>
        public ILONNetworkCP GetLONNetworkCPFromPointKey(string pointKey)
        {
            // CPs without a linked item are skipped, since they have no point key to compare.
            foreach (ILONNetworkCP oLonCP in m_oLONProfile.CPItems)
            {
                if (oLonCP.NetworkItem != null && oLonCP.NetworkItem.Key == pointKey)
                    return oLonCP;
            }

            return null;
        }

        /// <summary>
        /// Gets the list of all Tuning Network Items (ILONTuningCP).
        /// </summary>
        /// <returns>A list of ILONTuningCP.</returns>
        public IList<ILONTuningCP> GetLONNetworkTuningCPList()
        {
            List<ILONTuningCP> oILONTCPTunningList = new List<ILONTuningCP>();
            for (int nIndex = 0; nIndex < m_oLONProfile.CPItems.Count; nIndex++)
            {
                // CPItems order is kept, and only the items that are tuning CPs are copied.
                if (m_oLONProfile.CPItems[nIndex] is ILONTuningCP)
                    oILONTCPTunningList.Add((ILONTuningCP)m_oLONProfile.CPItems[nIndex]);
            }
            return oILONTCPTunningList;
        }

        /// <summary>
        /// Gets the first ILONTuningCP that contains the given name 
        /// as Linked Item, only resource index = 27.
        /// </summary>
        /// <remarks>This method is used to retrieve COV's linked to 
        /// application items.</remarks>
        /// <param name="name">The name that is contained in the ILONTuningCP.</param>
        /// <returns>The ILONTuningCP that matches the given name or null if not found.</returns>
        public ILONTuningCP GetTuningNetworkItemFromLinkedItemName(string name)
        {
            IList<ILONTuningCP> oILONTCPTunningList = GetLONNetworkTuningCPList();
            for (int iIndex = 0; iIndex < oILONTCPTunningList.Count; iIndex++)
            {
                // Only tuning CPs with resource index 27 are searched, and only through their
                // linked items, so a CP whose own name matches is not returned.
                if (((ILONNetworkCP)oILONTCPTunningList[iIndex]).ResourceIndex == 27)
                {
                    for (int iInsideIndex = 0; iInsideIndex < oILONTCPTunningList[iIndex].LinkedItems.Count; iInsideIndex++)
                    {
                        if (((ILONNetworkItem)oILONTCPTunningList[iIndex].LinkedItems[iInsideIndex]).Name == name)
                            return oILONTCPTunningList[iIndex];
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the list of System NVs.
        /// </summary>
        /// <returns>The list of ILONNetwortNV that are System NVs.</returns>
        public IList<ILONNetworkNV> GetSystemNVs()
        {
            IList<ILONNetworkNV> oILONNVs = new List<ILONNetworkNV>();
            for (int iIndex = 0; iIndex < m_oLONProfile.NVItems.Count; iIndex++)
            {
                // Only NVs marked as system variables are returned, in profile order.
                if (m_oLONProfile.NVItems[iIndex].IsSystemVariable)
                    oILONNVs.Add(m_oLONProfile.NVItems[iIndex]);
            }
            return oILONNVs;
        }

        /// <summary>
        /// Gets the ILONTuningCP that represents the SNVT_time_sec
        /// associated to send_heart_beat.
        /// </summary>
        /// <remarks>
        /// The CP used to connect the ILONTuningCP with the target is:
        /// sendHeartbeat.
        /// </remarks>
        /// <returns>The ILONTuningCP that represents the SNVT_time_sec
        /// associated to send_heart_beat.</returns>
        public ILONTuningCP GetSendHeartBeatVariable()
        {
            return pGetLONTuningCP(eLONTuningCPIndex.SendHeartBeat);
        }

        /// <summary>
        /// Gets the ILONTuningCP that represents the SNVT_time_sec
        /// associated to rec_heart_beat.
        /// </summary>
        /// <remarks>
        /// The CP used to connect the ILONTuningCP with the target is:
        /// receiveHeartbeat.
        /// </remarks>
        /// <returns>The ILONTuningCP that represents the SNVT_time_sec 
        /// associated to rec_heart_beat.</returns>
        public ILONTuningCP GetReceiveHeartBeatVariable()
        {
            return pGetLONTuningCP(eLONTuningCPIndex.ReceiveHeartBeat);
        }

        /// <summary>
        /// Gets the ILONTuningCP that represents the SNVT_time_sec
        /// associated to min_send_time.
        /// </summary>
        /// <remarks>
        /// The CP used to connect the ILONTuningCP with the target is:
        /// minSendTime.
        /// </remarks>
        /// <returns>The ILONTuningCP that represents the SNVT_time_sec 
        /// associated to min_send_time.</returns>
        public ILONTuningCP GetMinSendTimeVariable()
        {
            return pGetLONTuningCP(eLONTuningCPIndex.MinSendTime);
        }

        /// <summary>
        /// Gets the first ILONTuningCP that contains the given name.
        /// </summary>
        /// <remarks>The resource index must be 27.</remarks>
        /// <param name="name">The name that is contained in the ILONTuningCP.</param>
        /// <returns>The ILONTuningCP that matches the given name or null if not found.</returns>
        public ILONTuningCP GetTuningNetworkItemFromName(string name)
        {
            IList<ILONTuningCP> oILONTCPTunningList = GetLONNetworkTuningCPList();
            for (int iIndex = 0; iIndex < oILONTCPTunningList.Count; iIndex++)
            {
                // The name checked here is the tuning CP's own name, not the names of its linked
                // items, again limited to resource index 27.
                if (((ILONNetworkCP)oILONTCPTunningList[iIndex]).ResourceIndex == 27
                    && ((ILONNetworkItem)oILONTCPTunningList[iIndex]).Name == name)
                    return oILONTCPTunningList[iIndex];
            }
            return null;
        }

        /// <summary>
        /// Gets the NV storage occupancy for the device, calculated
        /// <list type="bullet">
        /// <item>Profile:  From profile contents.</item>
        /// <item>Plug-In:  From network items. Only NVs on the network and with a network item 
        ///                 calculate the occupancy.</item>
        /// </list>
        /// </summary>
        /// <returns>NV storage occupancy.</returns>
        public int GetNVStorageOccupancy()
        {
            int nOccupancy = 0;
            foreach (ILONNetworkItem oLONNetworkItem in m_oLONProfile.NVItems)
            {
                // In ReverseEngineering mode every NV counts with the length of its own type. In
                // the other modes only NVs that are on the network and have a linked application
                // item count, using the linked item's type length.
                if (m_oLONProfile.PluginMode == eLONPluginMode.ReverseEngineering)
                    nOccupancy = nOccupancy + oLONNetworkItem.Type.Length;
                else
                {
                    if (oLONNetworkItem.NetworkItem != null)
                    {
                        if (oLONNetworkItem.OnTheNetwork)
                            nOccupancy = nOccupancy + oLONNetworkItem.NetworkItem.Type.Length;
                    }
                }
            }
            return nOccupancy;
        }

        /// <summary>
        /// Gets the CP storage occupancy for the device, calculated
        /// <list type="bullet">
        /// <item>Profile:  From profile contents.</item>
        /// <item>Plug-In:  From network items. Only CPs on the network and with a network item 
        ///                 calculate the occupancy.</item>
        /// </list>
        /// </summary>
        /// <returns>CP storage occupancy.</returns>
        public int GetCPStorageOccupancy()
        {
            int nOccupancy = 0;
            foreach (ILONNetworkCP oLONNetworkCP in m_oLONProfile.CPItems)
            {
                // Same rule as for NVs: every CP counts in ReverseEngineering mode; otherwise only
                // CPs on the network with a linked item, using the linked type length.
                if (m_oLONProfile.PluginMode == eLONPluginMode.ReverseEngineering)
                    nOccupancy = nOccupancy + oLONNetworkCP.Type.Length;
                else
                {
                    if (oLONNetworkCP.NetworkItem != null)
                    {
                        if (oLONNetworkCP.OnTheNetwork)
                            nOccupancy = nOccupancy + oLONNetworkCP.NetworkItem.Type.Length;
                    }
                }
            }
            return nOccupancy;
        }

        /// <summary>
        /// Method that calculates the lon name for the given resource
        /// assuring that the lon name will not already be in the profile.
        /// </summary>
        /// <param name="networkItem">The ILONNetworkItem whose associated Applications
        /// Item you want to assign a unique lon name.</param>
        /// <returns>The unique lon name.</returns>
        public string CalculateLONNameUnique(ILONNetworkItem networkItem)
        {
            // A unique name can only be derived from the linked application item, so an item
            // without one is rejected.
            if (networkItem.NetworkItem == null)
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.ArgumentNull);

            ILONNetworkItem oLonItem = null;
            string lonName = networkItem.NetworkItem.CompleteName;
            // Inputs get "nvi" (or "cp" when permanent) and outputs get "nvo", unless the name
            // already starts with that prefix in any letter case. Names shorter than the prefix
            // are used as they are.
            if (networkItem.Direction == eDirection.Input)
            {
                if (!networkItem.IsPermanent)
                {
                    if (lonName.Length >= 3 && lonName.Substring(0, 3).ToUpper() != "NVI")
                        lonName = "nvi" + lonName;
                }
                else
                {
                    if (lonName.Length >= 2 && lonName.Substring(0, 2).ToUpper() != "CP")
                        lonName = "cp" + lonName;
                }
            }
            else
            {
                if (lonName.Length >= 3 && lonName.Substring(0, 3).ToUpper() != "NVO")
                    lonName = "nvo" + lonName;
            }

            oLonItem = GetLONNetworkItemFromLONName(lonName);

            // The base name is kept if no item uses it yet, or if the only item using it is the
            // one being named, so renaming an item to its own name leaves it unchanged.
            if (oLonItem == null || oLonItem == networkItem)
                return lonName;

            // Numeric suffixes are tried from 1 upward until a free name is found; with "nviTemp"
            // and "nviTemp1" both taken the result is "nviTemp2". Unlike the first check, a match
            // with networkItem itself is not accepted here.
            int nResult = 1;
            while ((oLonItem = GetLONNetworkItemFromLONName(lonName + Convert.ToString(nResult))) != null)
                ++nResult;

            return lonName + Convert.ToString(nResult);
        }

        /// <summary>
        /// Gets the ILONNetworkItem (ILONNetworkNV or ILONNetworkCP) whose lon name matches the given lon name.
        /// </summary>
        /// <param name="lonName">The lon name of the ILONNetworkItem desired.</param>
        /// <returns>The ILONNetworkItem whose lon name matches the given lon name or null if not found.</returns>
        public ILONNetworkItem GetLONNetworkItemFromLONName(string lonName)
        {
            // NVs are searched before CPs, and the first exact, case-sensitive name match is
            // returned.
            for (int index = 0; index < m_oLONProfile.NVItems.Count; index++)
            {
                if (m_oLONProfile.NVItems[index].Name == lonName)
                    return m_oLONProfile.NVItems[index];
            }

            for (int index = 0; index < m_oLONProfile.CPItems.Count; index++)
            {
                if (m_oLONProfile.CPItems[index].Name == lonName)
                    return m_oLONProfile.CPItems[index];
            }
            return null;
        }

        /// <summary>
        /// Method that assign Resource index to affectable CPs.
        /// Affectable CPs are the non-tuning CPs on the network with
        /// private or public scope.
        /// </summary>
        public void AssignResourceIndex()
        {
            // Private and public CPs have separate counters, both starting at 1; with CPs in order
            // Private, Public, Private the indexes become 1, 1, 2. CPs of any other scope, tuning
            // CPs and CPs off the network keep their ResourceIndex.
            int nCPPrivateCount = 0;
            int nCPGlobalCount = 0;

            //FBCCT plugin mode does not need this behavior
            if (m_oLONProfile.PluginMode != eLONPluginMode.ForwardEngineering)
                return;

            foreach (ILONNetworkCP oLonCP in m_oLONProfile.CPItems)
            {
                if (oLonCP is ILONTuningCP)
                    //Skip Tuning COVs
                    continue;

                // The cast to ILONNetworkItem is needed to read OnTheNetwork from an
                // ILONNetworkCP.
                if (((ILONNetworkItem)oLonCP).OnTheNetwork)
                {
                    switch (oLonCP.Scope)
                    {
                        case eLONScopeCP.Private:
                            oLonCP.ResourceIndex = ++nCPPrivateCount;
                            break;

                        case eLONScopeCP.Public:
                            oLonCP.ResourceIndex = ++nCPGlobalCount;
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Method used to compact lon indexes after a delete in CPs or NVs that has left a hole in the
        /// sequence of indicies.
        /// E.G.: From NVs in positions of record (0-9) we delete the NV that was in position 5, so we
        /// have indexes (0-4-6-7-8-9), this method corrects it to ( 0-4-5-6-7-8).
        /// </summary>
        public void CompactLonIndexes()
        {
            // Sorting by the current LONIndex keeps the relative order of the items, so
            // renumbering only closes gaps and never reorders. SortedList.Add throws on a
            // duplicate key, so two on-network NVs (or two on-network CPs) with the same LONIndex
            // abort the compaction before any index is changed.
            int iIndex = 0;
            SortedList<int, ILONNetworkNV> oLonOnNetNV = new SortedList<int, ILONNetworkNV>();

            //Clone the list of nv/cp excluding items off network
            for (iIndex = 0; iIndex < m_oLONProfile.NVItems.Count; iIndex++)
            {
                if(m_oLONProfile.NVItems[iIndex].OnTheNetwork)
                    oLonOnNetNV.Add(m_oLONProfile.NVItems[iIndex].LONIndex, m_oLONProfile.NVItems[iIndex]);
            }

            SortedList<int, ILONNetworkCP> oLonOnNetCP = new SortedList<int, ILONNetworkCP>();
            for (iIndex = 0; iIndex < m_oLONProfile.CPItems.Count; iIndex++)
            {
                if(m_oLONProfile.CPItems[iIndex].OnTheNetwork)
                    oLonOnNetCP.Add(m_oLONProfile.CPItems[iIndex].LONIndex, m_oLONProfile.CPItems[iIndex]);
            }

            //Assign lon indexes from 0 to nvs.count
            iIndex = 0;
            // NVs and CPs are numbered in separate sequences, each starting at 0. Items off the
            // network keep whatever index they had.
            foreach (ILONNetworkNV oLonNV in oLonOnNetNV.Values)
            {
                oLonNV.LONIndex = iIndex;
                ++iIndex;
            }

            //Assign lon indexes from 0 to cps.count
            iIndex = 0;
            foreach (ILONNetworkCP oLonCP in oLonOnNetCP.Values)
            {
                oLonCP.LONIndex = iIndex;
                ++iIndex;
            }
        }

        /// <summary>
        /// Gets the first ILONTuningCP that matches the given name and is a COV.
        /// </summary>
        /// <param name="strName">The name to find.</param>
        /// <returns>The COV ILONNetworkItem that matches the name or null if not found.</returns>
        public ILONTuningCP GetCovFromName(string strName)
        {
            ILONTuningCP oLonCOV = null;
            foreach (ILONNetworkCP oLonCP in m_oLONProfile.CPItems)
            {
                // IsCOV already returns false for null and for non-tuning CPs, so the cast below
                // cannot fail.
                if(IsCOV(oLonCP) && oLonCP.Name == strName)
                {
                    oLonCOV = (ILONTuningCP)oLonCP;
                    break;
                }
            }
            return oLonCOV;
        }

        /// <summary>
        /// Gets the maximum value of lon index used in the current os.
        /// </summary>
        /// <returns>The maximum value for lon index or -1 if there is no CP on the network.</returns>
        public int GetLonIndexMaxValueCPs()
        {
            // -1 is returned when no CP is on the network with a valid index. K_INVALID_LON_INDEX
            // (0xFFFF) marks an unassigned index and is excluded so it cannot be reported as the
            // maximum.
            int nMaxIndex = -1;
            for (int iIndex = 0; iIndex < m_oLONProfile.CPItems.Count; iIndex++)
            {
                if (((ILONNetworkItem)m_oLONProfile.CPItems[iIndex]).OnTheNetwork &&
                    ((ILONNetworkItem)m_oLONProfile.CPItems[iIndex]).LONIndex > nMaxIndex &&
                        ((ILONNetworkItem)m_oLONProfile.CPItems[iIndex]).LONIndex != K_INVALID_LON_INDEX)
                    nMaxIndex = ((ILONNetworkItem)m_oLONProfile.CPItems[iIndex]).LONIndex;
            }
            return nMaxIndex;
        }
   
        /// <summary>
        /// Gets the ILONNetworkNV from the given lon index.
        /// </summary>
        /// <param name="nLonIndex">The index in wich you want to find the ILONNetworkNV.</param>
        /// <returns>The ILONNetworkNV at position nLonIndex or null if not found.</returns>
        public ILONNetworkNV GetLonNVFromLonIndex(int nLonIndex)
        {
            // Every NV is searched, including those off the network, and the first with a matching
            // index is returned.
            foreach (ILONNetworkNV oLonNV in m_oLONProfile.NVItems)
            {
                if (oLonNV.LONIndex == nLonIndex)
                    return oLonNV;
            }
            return null;
        }

        /// <summary>
        /// Get the ILONNetworkCP or ILONNetworkNV whose Key is equal to the given point key.
        /// </summary>
        /// <param name="pointKey">The key of the item you want to retrieve.</param>
        /// <returns>If found the ILONNetworkCP/ILONNetworkNV that matches the given key or null if not found.</returns>
        /// <remarks>We assume only one NV and one CP can have the same point key.</remarks>
        public ILONNetworkItem GetLONNetworkItemFromPointKey(string pointKey)
        {
            //CP and NV have different indexes, in old get nv/cps we didn't take into account this so some cp(s) or nv(s) can have the same index.
            for (int iIndex = 0; iIndex < m_oLONProfile.NVItems.Count; iIndex++)
            {
                if (m_oLONProfile.NVItems[iIndex].NetworkItem != null && m_oLONProfile.NVItems[iIndex].NetworkItem.Key == pointKey)
                    return m_oLONProfile.NVItems[iIndex];
            }

            for (int iIndex = 0; iIndex < m_oLONProfile.CPItems.Count; iIndex++)
            {
                if (m_oLONProfile.CPItems[iIndex].NetworkItem != null && m_oLONProfile.CPItems[iIndex].NetworkItem.Key == pointKey)
                    return m_oLONProfile.CPItems[iIndex];
            }
            return null;
        }

        /// <summary>
        /// Gets the maximum value of lon index used in the current os.
        /// </summary>
        /// <returns>The maximum value for lon index or -1 if there is no NV on the network.</returns>
        public int GetLonIndexMaxValueNVs()
        {
            // Same rule as for CPs: -1 when no valid on-network NV exists, and the 0xFFFF marker
            // is never taken as the maximum.
            int nMaxIndex = -1;
            for (int iIndex = 0; iIndex < m_oLONProfile.NVItems.Count; iIndex++)
            {
                if (((ILONNetworkItem)m_oLONProfile.NVItems[iIndex]).OnTheNetwork &&
                    ((ILONNetworkItem)m_oLONProfile.NVItems[iIndex]).LONIndex > nMaxIndex &&
                        ((ILONNetworkItem)m_oLONProfile.NVItems[iIndex]).LONIndex != K_INVALID_LON_INDEX)
                    nMaxIndex = ((ILONNetworkItem)m_oLONProfile.NVItems[iIndex]).LONIndex;
            }
            return nMaxIndex;
        }

        /// <summary>
        /// Allows you to know if you must create a new CP minimum send time, added method that simplifies/optimizes
        /// EngineerOSpostProcess engineering step, but not adapted to this class.
        /// </summary>
        /// <param name="oLonCPMinSendTime">The new ILONNetworkCP object or null if not found or created.</param>
        /// <returns>True if you must create the new instance of ILONNetworkCP found in oLonCPMinSendTime, False if already exists 
        /// or if the code for minimum send time isnt declared by sys file.</returns>
        public bool MustCreateLonCPMinSendTime(out ILONNetworkCP oLonCPMinSendTime)
        {
            // True only when the system CPs define a min-send-time CP and the profile has none
            // yet. The out parameter is set whenever the system CPs define one, even when the
            // result is false.
            bool bMustCreateMinSendTime = false;

            oLonCPMinSendTime = null;

            //Get the sys declared CP for min send time, if not found use the CPs in the profile as default, but first take all 
            //system cps in order not to create this CP.
            ILONDeviceCaps oDevCaps = m_oLONProfile.DeviceCapabilities;
            // System CPs are taken in the helper's active measure system, so the returned CP
            // carries that system's units.
            IList<ILONTuningCP> oSystemCPs = oDevCaps.GetSystemCPs(m_eMeasureSystem);

            //Is CP min send time system variable
            foreach (ILONNetworkCP oLonCP in oSystemCPs)
            {
                if (Utility.IsCPMinSenTime(oLonCP))
                {
                    oLonCPMinSendTime = oLonCP;
                    break;
                }
            }

            if (oLonCPMinSendTime != null)  //If sys file defines the CP minimum send time and it does not already exist, create it
            {
                bMustCreateMinSendTime = true;

                //Now check if already exists, if yes skip another evaluation
                foreach (ILONNetworkCP oLonCP in m_oLONProfile.CPItems)
                {
                    if (Utility.IsCPMinSenTime(oLonCP))
                    {
                        bMustCreateMinSendTime = false;
                        break;
                    }
                }
            }
            return bMustCreateMinSendTime;
        }

        /// <summary>
        /// Gets the position of a system variable.
        /// </summary>
        /// <param name="oLonNVToFind">The NV to find the position.</param>
        /// <returns> The System NV's position or -1 if not found.</returns>
        public int GetLONSystemItemPosition(ILONNetworkNV oLonNVToFind)
        {
            int nResult = -1;
            int iIndex = -1;
            long uLonNVToFind;
            long uLonNVInProfile;

            // The result is the position within NVItems, counting all NVs and not only system NVs.
            foreach (ILONNetworkNV oLonNV in m_oLONProfile.NVItems)
            {
                ++iIndex;

                // long.MaxValue stands for "no functional block", so two items that both lack a
                // block count as matching on this field.
                uLonNVInProfile = oLonNV.FunctionalBlock != null ? oLonNV.FunctionalBlock.Key : long.MaxValue;
                uLonNVToFind = oLonNVToFind.FunctionalBlock != null ? oLonNVToFind.FunctionalBlock.Key : long.MaxValue;
                if (oLonNV.IsSystemVariable &&
                            oLonNV.Direction == oLonNVToFind.Direction &&
                            oLonNV.Type.NumericID == oLonNVToFind.Type.NumericID &&
                            uLonNVInProfile == uLonNVToFind)
                {
                    nResult = iIndex;
                    break;
                }
            }

            return nResult;
        }

        /// <summary>
        /// Gets the position of a system variable
        /// </summary>
        /// <param name="oLonCPToFind">The CP to find the position.</param>
        /// <returns>The System CP's position or -1 if not found.</returns>
        public int GetLONSystemItemPosition(ILONNetworkCP oLonCPToFind)
        {
            int nResult = -1;
            int iIndex = -1;
            long uLonCPToFind;
            long uLonCPInProfile;

            // This also matches on Scope and ResourceIndex, since several system CPs can share a
            // type and direction. The result is the position within CPItems.
            foreach (ILONNetworkCP oLonCP in m_oLONProfile.CPItems)
            {
                ++iIndex;

                uLonCPInProfile = oLonCP.FunctionalBlock != null ? oLonCP.FunctionalBlock.Key : long.MaxValue;
                uLonCPToFind = oLonCPToFind.FunctionalBlock != null ? oLonCPToFind.FunctionalBlock.Key : long.MaxValue;

                if (oLonCP.IsSystemVariable &&
                            oLonCP.Direction == oLonCPToFind.Direction &&
                            oLonCP.Type.NumericID == oLonCPToFind.Type.NumericID &&
                            oLonCP.Scope == oLonCPToFind.Scope &&
                            oLonCP.ResourceIndex == oLonCPToFind.ResourceIndex &&
                            uLonCPInProfile == uLonCPToFind)
                {
                    nResult = iIndex;
                    break;
                }
            }

            return nResult;
        }

        /// <summary>
        /// Allows you to know if the self documentation for every written NV is not already duplicated in the self documentation of
        /// another written NV, so occurs duplicated _lcm_Index or _lcm_MemberIndex in plugin, this always occurs when export an alarm nvt and
        /// a long-hex nvt to plugin because two different NVs file names can have the same self documentation, so theses long-hex and alarm NVs will
        /// have the same member index in the plugin, then must export to fbcct the NV that will be rewritten (in our case the long-hex) and
        /// export the alarm as new NV in the fbcct file.
        /// </summary>
        /// <param name="oLonNV">The NV to compare.</param>
        /// <returns>True if unique self documentation or False if already exists.</returns>
        public bool IsNVSelfDocUnique(ILONNetworkNV oLonNV)
        {
            // A blank self documentation is always reported as unique, so it is never compared
            // with other items.
            if (oLonNV.SelfDocumentation.Trim() == "")
            {
                //We use comparer by ext, empty self doc was not sent from natrium, so we enter and 
                //this function will return false, this method must check only with filled self doc nor empty
                return true;
            }

            foreach (ILONNetworkNV oLonNVInPF in m_oLONProfile.NVItems)
            {
                // Only NVs with a member index are compared, that is non-system NVs. An NV with
                // the same LONIndex is skipped because it is taken to be the item itself.
                if (Utility.HasMemberIndex(oLonNVInPF) &&
                    oLonNVInPF.LONIndex != oLonNV.LONIndex &&
                      oLonNV.SelfDocumentation == oLonNVInPF.SelfDocumentation)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Builds the NV Self Doc.
        /// </summary>
        /// <param name="item">The item where to get all the lon information 
        /// for building the self documentation.</param>
        /// <returns>A string with the selfdoc.</returns>
        public string BuildSelfDocumentation(ILONNetworkNV item)
        {
            string strSelfDoc = "";
            int nFunctionalBlockIndex = -1;

            if (item.FunctionalBlock != null)
                nFunctionalBlockIndex = m_oLONProfile.FunctionalBlocks.GetFunctionalBlockIndex(item.FunctionalBlock.Key);

            //First we check if there is already a selfdoc as system variable
            //when processing a .spi file.
            ILONNetworkNV oLonNV = item;
            // For a system NV, the self documentation declared by the device capabilities for the
            // same type ID is returned as it is, skipping the functional block form below. The
            // Internal measure system is used for this lookup.
            if (oLonNV.IsSystemVariable)
            {
                ILONDeviceCaps oLonDevCaps = m_oLONProfile.DeviceCapabilities;
                foreach (ILONNetworkNV sysNV in oLonDevCaps.GetSystemNVs(JALBERIO.Common.UoM.eMeasureSystem.SI))
                {
                    if (sysNV.Type.NumericID == oLonNV.Type.NumericID)
                    {
                        return sysNV.SelfDocumentation;
                    }
                }
            }
            else
            {
                strSelfDoc = ""; //we can pass an empty string when item belongs to fbctt, no need to calculate some strange strings that will not be used
            }

            //Check if the item has a functional block.
            if (item.FunctionalBlock != null)
                strSelfDoc = "@" + Convert.ToString(nFunctionalBlockIndex) + "|" + Convert.ToString(item.MemberIndex);

            return strSelfDoc;
        }

        /// <summary>
        /// Returns the selfdocumentation string for the given NETWORK resource.
        /// </summary>
        /// <param name="item">The item where to get all the lon information 
        /// for building the self documentation.</param>
        /// <returns>A string with the selfdoc.</returns>
        public string BuildSelfDocumentation(ILONNetworkCP item)
        {
            // The layout is "<applicability>,<selector>,<scope>\x80,<resource index>,<size>,1".
            // The applicability number is always followed by a ',', and each case below adds its
            // own selector text before the next ','.
            string cpSelfDoc = Convert.ToString(Convert.ToInt32(item.Applicability)) + ",";

            switch (item.Applicability)
            {
                case eLONApplicability.Device:
                    // With no applicability, the selector field is empty, which gives two commas
                    // in a row.
                    cpSelfDoc += CP_SELFDOC_SEPARATOR;
                    break;

                case eLONApplicability.FunctionalBlock:
                    // FunctionalBlock is dereferenced without a check, so this applicability
                    // requires a functional block to be set.
                    int nFunctionalBlockIndex = m_oLONProfile.FunctionalBlocks.GetFunctionalBlockIndex(item.FunctionalBlock.Key);
                    cpSelfDoc += Convert.ToString(nFunctionalBlockIndex) + CP_SELFDOC_SEPARATOR;
                    break;

                case eLONApplicability.NetworkVariable:
                    if (item is ILONTuningCP)
                    {
                        //Get the position in lon item in the profile
                        int nLconIndex = -1;

                        //Get linked items for COV CPs
                        IList<int> linkedNVs = new List<int>();

                        //Save the NV(s) linked to the COV
                        for (int i = 0; i < ((ILONTuningCP)item).LinkedItems.Count; i++)
                        {
                            // Only linked items on the network are listed, in LinkedItems order.
                            // Their LON indexes are joined with '.' and the last one is followed
                            // by ','; indexes 3 and 7 give "3.7,".
                            if (((ILONNetworkItem)((ILONTuningCP)item).LinkedItems[i]).OnTheNetwork)
                            {
                                nLconIndex = ((ILONNetworkItem)((ILONTuningCP)item).LinkedItems[i]).LONIndex;
                                linkedNVs.Add(nLconIndex);
                                nLconIndex = -1; //set default again
                            }
                        }

                        if (linkedNVs.Count > 0)
                        {
                            //Append the lon index
                            for (int i = 0; i < linkedNVs.Count; i++)
                            {
                                int nLconNV = linkedNVs[i];
                                cpSelfDoc += Convert.ToString(nLconNV);
                                cpSelfDoc += (i == (linkedNVs.Count - 1) ? CP_SELFDOC_SEPARATOR : CP_SELECTOR_SEPARATOR);
                            }
                        }
                        else
                            cpSelfDoc += CP_SELFDOC_SEPARATOR;
                    }
                    else
                        cpSelfDoc += CP_SELFDOC_SEPARATOR;
                    break;
            }

            cpSelfDoc += Convert.ToString(Convert.ToInt32(item.Scope));
            // CP_SELFDOC_FLAG holds the four literal characters backslash, 'x', '8', '0', not a
            // single byte, because the verbatim escape stays in the string.
            cpSelfDoc += CP_SELFDOC_FLAG + CP_SELFDOC_SEPARATOR;

            cpSelfDoc += Convert.ToString(item.ResourceIndex) + CP_SELFDOC_SEPARATOR;

            //Set the size of the CP based on the CP network item type of the applications item linked
            if (item.NetworkItem != null)
                cpSelfDoc += Convert.ToString(item.NetworkItem.Type.Length) + CP_SELFDOC_SEPARATOR;
            else
                cpSelfDoc += Convert.ToString(item.Type.Length) + CP_SELFDOC_SEPARATOR;

            cpSelfDoc += "1"; //Static binding flag.

            return cpSelfDoc;
        }

        /// <summary>
        /// Gets if an item is of type COV.
        /// </summary>
        /// <param name="oLonItem">The item to check if is type COV.</param>
        /// <returns>True if item type is COV, False if not.</returns>
        public bool IsCOV(ILONNetworkItem oLonItem)
        {
            if (oLonItem == null)
                return false;

            if (oLonItem is ILONTuningCP)
            {
                ILONTuningCP cp = (ILONTuningCP)oLonItem;
                // A COV is a tuning CP with Global scope and resource index 27. A tuning CP with
                // index 27 and another scope does not qualify.
                if ((((ILONNetworkCP)cp).Scope == eLONScopeCP.Standard && ((ILONNetworkCP)cp).ResourceIndex == 27))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns True if the item has a member index otherwise False.
        /// </summary>
        /// <param name="oILonItem">The item to check if has number.</param>
        /// <returns>True if item has member index, False if not.</returns>
        public bool HasMemberIndex(ILONNetworkItem oILonItem)
        {
            // Only non-system NVs carry a member index. CPs and a null item return false.
            ILONNetworkNV oLonNV = oILonItem as ILONNetworkNV;
            return (oLonNV != null && !oLonNV.IsSystemVariable);
        }

        /// <summary>
        /// Calculates the selfdoc for a given NV
        /// </summary>
        /// <param name="oLonNV">The NV for calculating its selfdoc</param>
        /// <param name="oLONProfile">The profile interface.</param>
        /// <returns>The NV selfdoc string.</returns>
        public string CalculateNVSelfDoc(ILONNetworkNV oLonNV, ILONProfile oLONProfile)
        {
            // Without a functional block there is no "@block|member" form, so an empty string is
            // returned. The block index is looked up in the profile passed in, not in the helper's
            // own profile.
            if (oLonNV.FunctionalBlock == null)
                return "";

            if (oLonNV.FunctionalBlock == null)
                return "";

            int nFunctionalBlockIndex = oLONProfile.FunctionalBlocks.GetFunctionalBlockIndex(oLonNV.FunctionalBlock.Key);

            return "@" + nFunctionalBlockIndex.ToString() + "|" + oLonNV.MemberIndex.ToString();
        }

        /// <summary>
        /// Gets if a CP is a ReceiveHeartBeat
        /// </summary>
        /// <param name="oLonItem">The item to check if is type ReceiveHeartBeat.</param>
        /// <returns>True if item type is ReceiveHeartBeat, False if not.</returns>
        public bool IsReceiveHeartBeat(ILONNetworkItem oLonItem)
        {
            if (oLonItem == null)
                return false;

            if (oLonItem is ILONTuningCP)
            {
                ILONTuningCP cp = (ILONTuningCP)oLonItem;
                // Receive heartbeat is recognised by Global scope and resource index 48 on a
                // tuning CP.
                if ((((ILONNetworkCP)cp).Scope == eLONScopeCP.Standard && ((ILONNetworkCP)cp).ResourceIndex == 48))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Gets if a CP is a Minimum send time CP.
        /// </summary>
        /// <param name="oLonItem">The item to check if is type Minimum send time.</param>
        /// <returns>True if item type is Minimum send time, False if not.</returns>
        public bool IsCPMinSenTime(ILONNetworkItem oLonItem)
        {
            if (oLonItem == null)
                return false;

            if (oLonItem is ILONTuningCP)
            {
                ILONTuningCP cp = (ILONTuningCP)oLonItem;
                // Minimum send time is recognised by Global scope and resource index 52 on a
                // tuning CP.
                if ((((ILONNetworkCP)cp).Scope == eLONScopeCP.Standard && ((ILONNetworkCP)cp).ResourceIndex == 52))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Converts the given numeric value in the given measure system to the internal representation.
        /// </summary>
        /// <param name="measureSystem">The measure system of the actual value.</param>
        /// <param name="type">The type of the value.</param>
        /// <param name="value">The value to convert.</param>
        /// <returns>A double with the converted value.</returns>
        public double ConvertFromMeasureSystemToInternalValue(JALBERIO.Common.UoM.eMeasureSystem measureSystem, INumericType type, double value)
        {
            // Both units are looked up by measure system on the type and cast to IPhysicalUnit;
            // the cast throws if the unit for either system is not a physical unit.
            JALBERIO.Common.UoM.IPhysicalUnit oPhysUnitFrom = (JALBERIO.Common.UoM.IPhysicalUnit)type.UnitsOfMeasures[measureSystem].Unit;
            JALBERIO.Common.UoM.IPhysicalUnit oPhysUnitTo = (JALBERIO.Common.UoM.IPhysicalUnit)type.UnitsOfMeasures[JALBERIO.Common.UoM.eMeasureSystem.SI].Unit;

            double dSiBaseUnitValue = oPhysUnitFrom.ConvertToBaseSIUnit(value);
            double dReturnValue = oPhysUnitTo.ConvertFromBaseSIUnit(dSiBaseUnitValue);

            // The value of 0 in the source unit is carried through the same conversion and
            // subtracted, so only the scale factor is applied and any offset between the units
            // cancels out; for a unit with scale 2 and offset 5 both ways, 10 maps to 25, 0 maps
            // to 5, and the result is 20.
            double dOffsetResult = oPhysUnitFrom.ConvertToBaseSIUnit(0);
            double dOffsetOut = oPhysUnitTo.ConvertFromBaseSIUnit(dOffsetResult);

            return dReturnValue - dOffsetOut;
        }

        /// <summary>
        /// Converts the given numeric value in its internal representation to the given measure system.
        /// </summary>
        /// <param name="measureSystem">The measure system to what to convert the given value.</param>
        /// <param name="type">The type of the value.</param>
        /// <param name="value">The value to convert.</param>
        /// <returns>A double in the given measure system.</returns>
        public double ConvertFromInternalValueToMeasureSystem(JALBERIO.Common.UoM.eMeasureSystem measureSystem, INumericType type, INumericValue value)
        {
            JALBERIO.Common.UoM.IPhysicalUnit oPhysUnitTo = (JALBERIO.Common.UoM.IPhysicalUnit)type.UnitsOfMeasures[measureSystem].Unit;

            double dReturnValue = oPhysUnitTo.ConvertFromBaseSIUnit(value.InternalValue);

            // Same offset cancellation as the forward conversion: the converted value of 0 is
            // subtracted, so the result is a pure scaled difference. InternalValue is fed straight
            // to ConvertFromBaseSIUnit, so the internal value is taken as already being in the SI
            // base unit.
            double dOffsetOut = oPhysUnitTo.ConvertFromBaseSIUnit(0);
            
            return dReturnValue - dOffsetOut;
        }

        /// <summary>
        /// Gets the position of a functional block network resource
        /// from the given string self documentation.
        /// </summary>
        /// <remarks>
        /// Only supported by the folowing means of self doc:
        ///     * @nnn|nnn
        ///     * @nnn#
        /// </remarks>
        /// <param name="strSelfDoc">The string to be parsed.</param>
        /// <returns>The Functional Block Index or a negative value if not found.</returns>
        public int GetFunctBlockPosFromSelfDoc(string strSelfDoc)
        {
            string sValue = null;
            int iPosition = -1;

            uint uIndex = 1;
            // Scanning starts at index 1 to skip the leading '@'; for "@12|3" the text between '@'
            // and '|' is "12", so the result is 12.
            int iIndexOf = strSelfDoc.IndexOf('|');
            int iIndexOfBlank = strSelfDoc.IndexOf('#');
            int iSpecialChar = strSelfDoc.IndexOf(';');

            // Anything from the first ';' on is cut off before parsing, but iIndexOf and
            // iIndexOfBlank were taken from the full string, so a '|' or '#' after the ';' can
            // still pass the format check and give a Substring length past the cut.
            if (iSpecialChar != -1)
                strSelfDoc = strSelfDoc.Substring(0, iSpecialChar);

            // Only strings that begin with '@' and hold a '|' or '#' are parsed; anything else
            // returns -1 at once.
            if (strSelfDoc.IndexOf('@') != 0 || (iIndexOf == -1 && iIndexOfBlank == -1))
                return iPosition;

            // Any parse or Substring failure (for example "@|3", "@abc|1" or a separator after the
            // ';') is caught and mapped to -1, so callers only ever see a non-negative index or
            // -1.
            try
            {
                // When both separators are present, '|' takes precedence over '#', whatever their
                // order.
                if (iIndexOf != -1)
                    sValue = strSelfDoc.Substring((int)uIndex, iIndexOf - (int)uIndex);
                else
                    if (iIndexOfBlank != -1)
                        sValue = strSelfDoc.Substring((int)uIndex, iIndexOfBlank - (int)uIndex);

                iPosition = Int32.Parse(sValue);
            }
            catch
            {
                iPosition = -1;
            }
            return iPosition;
        }

        #endregion



        #region Private Methods

        /// <summary>
        /// Returns the ILONTuningCP that matches the given index.
        /// </summary>
        /// <param name="LONTuningCPIndex">One of eLONTuningCPIndex.</param>
        /// <returns>The ILONTuningCP that has the given resource index.</returns>
        private ILONTuningCP pGetLONTuningCP(eLONTuningCPIndex LONTuningCPIndex)
        {
            IList<ILONTuningCP> oILonTCPTunningList = GetLONNetworkTuningCPList();

            for (int iIndex = 0; iIndex < oILonTCPTunningList.Count; iIndex++)
            {
                // A match needs Global scope as well as the enum value as resource index. The
                // first match in CP order is returned.
                if (((ILONNetworkCP)oILonTCPTunningList[iIndex]).Scope == eLONScopeCP.Standard
                    && ((ILONNetworkCP)oILonTCPTunningList[iIndex]).ResourceIndex == (int)LONTuningCPIndex)
                {
                    return oILonTCPTunningList[iIndex];
                }
            }
            return null;
        }

        #endregion

    }

    #endregion
}
