/*
 * Brings a LON profile in line with a generic network profile whose items are looked up by point
 * key. CreateInstance picks a subclass from the LON profile type, and the constructor indexes the
 * network items. SyncronizeAll then runs four passes in order. The first converts NVs whose point
 * is now a CP (and CPs whose point is now an NV), drops COV tuning CPs with no active linked NV
 * and fills empty CP values. The second adds or removes system NVs and CPs. The last two rebuild
 * NV and CP self-documentation after the item set and CP applicability are final.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.Profiles;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.UoM;
using System.Diagnostics;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.UI.LON
{
    internal abstract class Syncronizer
    {
        protected LONProfile m_oLONProfile = null;
        /// <summary>
        /// Keyed by PointKey. A duplicate key among the network items makes Dictionary.Add throw in
        /// the constructor.
        /// </summary>
        private Dictionary<string, NetworkItem> m_DictNetItems = new Dictionary<string, NetworkItem>();

        internal Syncronizer(JALBERIO.Common.Network.INetworkProfile oINetProfile, LONProfile oLONProfile)
        {
            m_oLONProfile = oLONProfile;

            foreach (NetworkItem oNetItem in oINetProfile.NetworkItems)
            {
                m_DictNetItems.Add(oNetItem.PointKey, oNetItem);
            }
        }

        /// <summary>
        /// Only FastMap, FixedMap and BackwardCompatibility are handled; any other type returns
        /// null rather than throwing.
        /// </summary>
        internal static Syncronizer CreateInstance(JALBERIO.Common.Network.INetworkProfile oINetProfile, LONProfile oLONProfile)
        {
            Syncronizer syncronizer = null;

            switch (oLONProfile.Type)
            {
                case JALBERIO.Common.Network.LON.eLONProfileType.FastMap:
                    {
                        syncronizer = new FastMapSyncronizer(oINetProfile, oLONProfile);
                    }
                    break;

                case JALBERIO.Common.Network.LON.eLONProfileType.FixedMap:
                    {
                        syncronizer = new FixedMapSyncronizer(oINetProfile, oLONProfile);
                    }
                    break;

                case JALBERIO.Common.Network.LON.eLONProfileType.BackwardCompatibility:
                    {
                        syncronizer = new BackwardCompatibilitySyncronizer(oINetProfile, oLONProfile);
                    }
                    break;
            }

            return (syncronizer);
        }

        /// <summary>
        /// Returns null when the key is absent, which callers use to skip or ignore unmatched
        /// items.
        /// </summary>
        protected NetworkItem GetNetItemFromKey(string strPointKey)
        {
            NetworkItem oNetItem = null;
            m_DictNetItems.TryGetValue(strPointKey, out oNetItem);
            return oNetItem;
        }

        /// <summary>
        /// Both items must be LONNetworkItem instances or the casts throw. Afterwards the target
        /// refers to the same NetworkItem object as the source, and code that converts items relies
        /// on that link being set.
        /// </summary>
        protected void CopyLonItemCommonProperties(ILONNetworkItem oISourceItem, ILONNetworkItem oITargetItem)
        {
            LONNetworkItem oSourceItem = (LONNetworkItem)oISourceItem;
            LONNetworkItem oTargetItem = (LONNetworkItem)oITargetItem;

            oTargetItem.Applicability = oSourceItem.Applicability;
            oTargetItem.Direction = oSourceItem.Direction;
            oTargetItem.FunctionalBlock = oSourceItem.FunctionalBlock;
            oTargetItem.Name = oSourceItem.Name;
            oTargetItem.SelfDocumentation = oSourceItem.SelfDocumentation;
            oTargetItem.Type = oSourceItem.Type;
            oTargetItem.NetworkItem = oSourceItem.NetworkItem;

            oTargetItem.IsSystemVariable = oSourceItem.IsSystemVariable;
        }

        /// <summary>
        /// Compares by reference. Counting starts at -1, so the first match returns 0. If nothing
        /// matches, the loop leaves the value at Count - 1, and an empty collection gives -1.
        /// </summary>
        protected int pGetPositionInCPCollection(LONNetworkCP oLonCP)
        {
            int intPosition = -1;
            foreach (LONNetworkCP oLonCPChecked in m_oLONProfile.CPItems)
            {
                intPosition++;
                if (oLonCPChecked == oLonCP)
                    return intPosition;
            }

            return intPosition;
        }

        /// <summary>
        /// Order matters: self-documentation and CP applicability are computed from the items added
        /// or removed by the first two passes.
        /// </summary>
        public void SyncronizeAll(MeasureSystem oMeasureSystem)
        {
            SyncronizeAppPoints();
            SyncronizeSystemLonVars();
            SyncronizeNVSelfDocs(oMeasureSystem);
            SyncronizeCPSelfDocs(oMeasureSystem);
        }

        /// <summary>
        /// Works in phases. Both conversion lists are gathered before the profile collections
        /// change, because NVItems and CPItems cannot be added to while they are being enumerated.
        /// </summary>
        public virtual void SyncronizeAppPoints()
        {
            List<ILONNetworkNV> lstNV4CP = new List<ILONNetworkNV>();
            List<ILONNetworkCP> lstCP4NV = new List<ILONNetworkCP>();

            string strKey = null;
            NetworkItem oTrash = null;
            LONNetworkItem oLONNetItem = null;

            //Get NVs to sync
            foreach (ILONNetworkNV oILonNV in m_oLONProfile.NVItems)
            {
                oLONNetItem = (LONNetworkItem)oILonNV;
                // System variables are skipped here; SyncronizeSystemLonVars manages them.
                if (oLONNetItem.IsSystemVariable)
                    continue;

                if (oILonNV.NetworkItem == null)
                    continue;

                strKey = oILonNV.NetworkItem.PointKey;
                oTrash = GetNetItemFromKey(strKey);

                // A key that is not found gives null, which fails the is test, so NVs without a
                // matching network item are left as they are.
                if (oTrash is JALBERIO.FX.Profiles.NetworkCP)
                {
                    lstNV4CP.Add(oILonNV);
                }

                // For each NV, every CP is scanned. A COV tuning CP survives only while at least
                // one linked NV is on the network; otherwise it is queued here. Removal waits
                // until the scan ends, because CPItems is being enumerated.
                List<LONNetworkCP> oListCPToDelete = null;

                foreach (ILONNetworkCP oLonCP in m_oLONProfile.CPItems)
                {
                    LONNetworkCP oLonCPChecked = (LONNetworkCP)oLonCP;
                    bool blnNeedKeepCOV = false;

                    // validate COV linked NV are active, if not CP need delete
                    if (oLonCPChecked is LONNetworkTuningCP)
                    {
                        LONNetworkTuningCP oTuningCP = (LONNetworkTuningCP)oLonCPChecked;
                        if (Utility.IsCOV(oTuningCP))
                        {
                            blnNeedKeepCOV = false;
                            foreach (LONNetworkNV oTuningRelatedNV in oTuningCP.LinkedItem)
                            {
                                if (oTuningRelatedNV.OnTheNetwork)
                                {
                                    blnNeedKeepCOV = true;
                                    break;
                                }
                            }

                            if (!blnNeedKeepCOV) // CP need be deleted
                            {
                                if (oListCPToDelete == null)
                                    oListCPToDelete = new List<LONNetworkCP>();

                                oListCPToDelete.Add((LONNetworkCP)oTuningCP);
                            }
                        }
                    }
                }

                // Each queued CP is removed at its current position, and the LON indexes are then
                // compacted so their numbering has no gaps.
                if (oListCPToDelete != null)
                {
                    int intPosition;
                    foreach (LONNetworkCP oLonCPChecked in oListCPToDelete)
                    {
                        intPosition = pGetPositionInCPCollection(oLonCPChecked);
                        m_oLONProfile.CPItems.RemoveAt(intPosition);
                    }

                    // Update Indexes
                    Utility.CompactLonIndexes(m_oLONProfile);
                }
            }

            //Get CPs to sync
            foreach (ILONNetworkCP oILonCP in m_oLONProfile.CPItems)
            {
                oLONNetItem = (LONNetworkItem)oILonCP;
                if (oLONNetItem.IsSystemVariable)
                    continue;

                if (oILonCP.NetworkItem == null)
                    continue;

                strKey = oILonCP.NetworkItem.PointKey;
                oTrash = GetNetItemFromKey(strKey);

                // A CP whose point key is no longer in the network profile is left untouched.
                if (oTrash == null)
                {
                    continue;
                }

                // The CP's point is now an NV, so the CP is queued for conversion.
                if (oTrash is JALBERIO.FX.Profiles.NetworkNV)
                {
                    lstCP4NV.Add(oILonCP);
                }
            }

            //Syncronize NVs
            foreach (ILONNetworkNV oILonNV in lstNV4CP)
            {
                Debug.WriteLine("Syncronized " + oILonNV.Name);
                // Builds a legacy-scope CP with functional-block applicability that is not on the
                // network. Its value is taken from the linked network item, which the earlier null
                // check guarantees. Clearing the NV's link afterwards stops it from being matched
                // and converted again.
                LONNetworkCP oLonCP = new LONNetworkCP(JALBERIO.Common.Network.LON.eLONApplicability.FunctionalBlock , JALBERIO.Common.Network.LON.eLONScopeCP.Legacy);
                oLonCP.OnTheNetwork = false;
                this.CopyLonItemCommonProperties(oILonNV, oLonCP);
                oLonCP.Value = oLonCP.NetworkItem.Value;
                oLonCP.Name = "";
                m_oLONProfile.CPItems.Add(oLonCP);

                ((LONNetworkNV)oILonNV).NetworkItem = null;
            }

            //Syncronize CPs
            foreach (ILONNetworkCP oILonCP in lstCP4NV)
            {
                Debug.WriteLine("Syncronized " + oILonCP.Name);
                // Mirrors the NV conversion: a new NV gets the CP's common properties and a blank
                // name, and the CP's link is then cleared.
                LONNetworkNV oLonNV = new LONNetworkNV();
                this.CopyLonItemCommonProperties(oILonCP, oLonNV);
                oLonNV.Name = "";
                m_oLONProfile.NVItems.Add(oLonNV);

                ((LONNetworkCP)oILonCP).NetworkItem = null;
            }

            #region Verify CP with no value

            // Covers both existing CPs and those just created from NVs. A CP with no value gets
            // its type's default value.
            foreach (ILONNetworkCP oILonCP in m_oLONProfile.CPItems)
            {
                LONNetworkCP oCP = (LONNetworkCP)oILonCP;
                if (oCP.Value == null)
                {
                    oCP.Value = oCP.Type.GetDefault();
                }
            }

            #endregion
        }

        /// <summary>
        /// Rebuilds the self-documentation of every NV, including system NVs, with a factory bound
        /// to the given measure system.
        /// </summary>
        public virtual void SyncronizeNVSelfDocs(MeasureSystem oMeasureSystem)
        {
            LONNetworkFactory oFactory = new LONNetworkFactory(oMeasureSystem);
            foreach (LONNetworkNV oNetItem in m_oLONProfile.NVItems)
            {
                oNetItem.SelfDocumentation = oFactory.BuildSelfDocumentation(oNetItem, this.m_oLONProfile);
            }
        }

        public virtual void SyncronizeCPSelfDocs(MeasureSystem oMeasureSystem)
        {
            LONNetworkFactory oFactory = new LONNetworkFactory(oMeasureSystem);

            bool blnActive;
            foreach (LONNetworkCP oNetItem in m_oLONProfile.CPItems)
            {
                // A tuning CP gets NetworkVariable applicability when any linked NV is on the
                // network, and Device otherwise; every other CP gets FunctionalBlock. This is set
                // before BuildSelfDocumentation, which reads the item.
                if (oNetItem is LONNetworkTuningCP)
                {
                    blnActive = false;

                    LONNetworkTuningCP oNetCP = (LONNetworkTuningCP)oNetItem;
                    foreach (LONNetworkNV oNetNV in oNetCP.LinkedItem)
                    {
                        if (oNetNV.OnTheNetwork)
                        {
                            blnActive = true;
                            break;
                        }
                    }

                    if (blnActive)
                        oNetCP.Applicability = JALBERIO.Common.Network.LON.eLONApplicability.NetworkVariable;
                    else
                        oNetCP.Applicability = JALBERIO.Common.Network.LON.eLONApplicability.Device;
                }
                else
                {
                    oNetItem.Applicability = JALBERIO.Common.Network.LON.eLONApplicability.FunctionalBlock;
                }

                oNetItem.SelfDocumentation = oFactory.BuildSelfDocumentation(oNetItem, this.m_oLONProfile);
            }
        }
        
        /// <summary>
        /// Adds or removes the device's system NVs and CPs. They are appended with a LON index one
        /// above the current maximum; for example, a maximum of 7 gives 8.
        /// </summary>
        public virtual void SyncronizeSystemLonVars()
        {
            int intPosition = -1;
            bool blnDoPropagation = false;
            LONNetworkCP oLONCP;

            // Propagation is needed as soon as any CP in the profile is a COV CP; the scan stops
            // at the first one.
            foreach (ILONNetworkCP oITmp in this.m_oLONProfile.CPItems)
            {
                oLONCP = (LONNetworkCP)oITmp;
                if (Utility.IsCOV(oLONCP))
                {
                    blnDoPropagation = true;
                    break;
                }
            }

            LONDeviceCaps oLonDev = (LONDeviceCaps)this.m_oLONProfile.DeviceCapabilities;
            
            // Each system NV missing from the profile is added. Ones already present are left as
            // they are.
            foreach (LONNetworkNV oLonNV in oLonDev.SystemNVs)
            {
                intPosition = Utility.GetLONSystemItemPosition(oLonNV, this.m_oLONProfile);
                if (intPosition == -1)
                {
                    oLonNV.LONIndex = Utility.GetLonIndexMaxValueNVs(m_oLONProfile) + 1;
                    this.m_oLONProfile.NVItems.Add(oLonNV);
                }
            }

            LONNetworkTuningCP oLonTuningCP;
            foreach (LONNetworkCP oLonCP in oLonDev.SystemCPs)
            {
                oLONCP = oLonCP;
                // The minimum-send-time CP exists only while a COV CP exists. It is added when
                // missing, or removed, followed by index compaction, when no COV CP remains.
                if ( Utility.IsCPMinSenTime(oLonCP))
                {
                    if (blnDoPropagation)
                    {
                        intPosition = Utility.GetLONSystemItemPosition(oLONCP, this.m_oLONProfile);
                        if (intPosition == -1)
                        {
                            oLONCP.LONIndex = Utility.GetLonIndexMaxValueCPs(m_oLONProfile) + 1;
                            this.m_oLONProfile.CPItems.Add(oLONCP);
                        }
                    }
                    else
                    {
                        intPosition = Utility.GetLONSystemItemPosition(oLONCP, this.m_oLONProfile);
                        if (intPosition != -1)
                        {
                            //delete
                            this.m_oLONProfile.CPItems.RemoveAt(intPosition);
                            Utility.CompactLonIndexes(this.m_oLONProfile);
                        }
                    }
                }
                else //is a system TUNING Item - need be showed even with no parametrization
                {
                    intPosition = Utility.GetLONSystemItemPosition(oLONCP, m_oLONProfile);
                    if (intPosition == -1)
                    {
                        // Any other system CP is cast to a tuning CP, so a non-tuning item here
                        // throws. When missing, it is added only if AlwaysCreate is set; an
                        // existing one is kept.
                        oLonTuningCP = (LONNetworkTuningCP)oLONCP;
                        if (oLonTuningCP.AlwaysCreate)
                        {
                            oLONCP.LONIndex = Utility.GetLonIndexMaxValueCPs(m_oLONProfile) + 1;
                            this.m_oLONProfile.CPItems.Add(oLONCP);
                        }
                    }
                }
            }
        }
    }
}
