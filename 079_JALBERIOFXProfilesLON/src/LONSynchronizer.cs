using System;
using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Common;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Profiles.LON
{
    class LONSynchronizer : IProtocolSynchronizer<IApplication>
    {
        #region Implementation of IProtocolSynchronizer<IApplication>
        
        public void Synchronize(ISynchronizableProtocolProfile<IApplication> protocol, IApplication oApp)
        {
            eMeasureSystem MeasureSystem = oApp.Header.UnitSystem;
            INetworkProfile oNetworkProfile = oApp.NetworkProfile;

            // create the sync utilities
            ILONFactory oFactory = FactoryRepository.GetFactory<ILONFactory>();
            ILONProfile oLONProfile = (ILONProfile)protocol;
            ILONProfileHelper oLONProfileHelper = oFactory.CreateLONProfileHelper(oLONProfile, MeasureSystem);

            // Throws if two network items share a key.
            Dictionary<string, INetworkItem> m_DictNetItems = new Dictionary<string, INetworkItem>();
            foreach (INetworkItem item in oNetworkProfile.NetworkItems)
            {
                m_DictNetItems.Add(item.Key, item);
            }

            // The order matters: app points are reconciled first, system items are added or
            // removed next, and self-documentation is built last so that it covers the final item
            // set.
            pSyncronizeLonAppPoints(oLONProfile, oLONProfileHelper, m_DictNetItems);
            pSyncronizeSystemLonVars(MeasureSystem, oLONProfile, oLONProfileHelper);
            pSyncronizeNVSelfDocs(oLONProfile, oLONProfileHelper);
            pSyncronizeCPSelfDocs(oLONProfile, oLONProfileHelper);
        }

        #endregion

        #region Private Members

        /// <summary>
        /// Removes or converts profile items whose app point is missing or has changed kind, and
        /// drops COV tuning CPs that no longer have a linked NV on the network.
        /// </summary>
        private void pSyncronizeLonAppPoints(ILONProfile oLONProfile, ILONProfileHelper lonProfHelp, Dictionary<string, INetworkItem> m_DictNetItems)
        {
            List<ILONNetworkNV> lstNvsToRemove = new List<ILONNetworkNV>();
            List<ILONNetworkCP> lstCpsToRemove = new List<ILONNetworkCP>();
            string strKey = null;
            INetworkItem netItem = null;
            ILONNetworkItem lonItemGen = null;
            
            ILONFactory oFactory = FactoryRepository.GetFactory<ILONFactory>();
            IList<ILONNetworkCP> lstCOVCpsToRemove;
            {
                // this will handle all of the NVs
                foreach (ILONNetworkNV oLonNV in oLONProfile.NVItems)
                {
                    lonItemGen = oLonNV;

                    // ignore NVs that are protocol system items or not linked to an app point
                    if (!lonItemGen.IsSystemVariable && oLonNV.NetworkItem != null)
                    {
                        strKey = oLonNV.NetworkItem.Key;
                        netItem = pGetNetItemFromKey(strKey, m_DictNetItems);
                        if (netItem != null)
                        {
                            // this part is for the DefaultAll eLONScopeNV options
                            if (netItem is ILONNetworkCP)
                            {
                                lstNvsToRemove.Add(oLonNV);
                            }
                        }
                        else
                        {
                            oLonNV.NetworkItem = null;
                        }

                        // this part is to look for orphaned NVs and CPs and remove them
                        lstCOVCpsToRemove = null;
                        // This scan runs again for every linked NV, and each pass drops any COV
                        // tuning CP whose linked NVs are all off the network.
                        foreach (ILONNetworkCP oLonCP in oLONProfile.CPItems)
                        {
                            bool bFoundNVOnNetwork = false;

                            if (oLonCP is ILONTuningCP)
                            {
                                ILONTuningCP tunCP = (ILONTuningCP)oLonCP;
                                // Only COV tuning CPs are checked; a COV CP with no linked items
                                // counts as orphaned.
                                if (lonProfHelp.IsCOV(tunCP))
                                {
                                    foreach (ILONNetworkNV tuningsNV in tunCP.LinkedItems)
                                    {
                                        if (tuningsNV.OnTheNetwork)
                                        {
                                            bFoundNVOnNetwork = true;
                                            break;
                                        }
                                    }

                                    if (!bFoundNVOnNetwork)
                                    {
                                        if (lstCOVCpsToRemove == null) lstCOVCpsToRemove = new List<ILONNetworkCP>();
                                        lstCOVCpsToRemove.Add(tunCP);
                                    }
                                }
                            }
                        }

                        if (lstCOVCpsToRemove != null)
                        {
                            // Removal waits until the scan has finished, so CPItems is not changed
                            // while it is being enumerated.
                            foreach (ILONNetworkCP oCPToRemove in lstCOVCpsToRemove)
                            {
                                int i = pGetPositionInCPCollection(oCPToRemove, oLONProfile);
                                oLONProfile.CPItems.RemoveAt(i);
                            }

                            // we removed some CPs so we have to compact the lon indices
                            lonProfHelp.CompactLonIndexes();
                        }
                    }
                }

                // this will do the same thing as above for CPs only
                foreach (ILONNetworkCP oLonCP in oLONProfile.CPItems)
                {
                    lonItemGen = oLonCP;

                    // ignore CPs that are protocol system items or not linked to an app point
                    if (!lonItemGen.IsSystemVariable && oLonCP.NetworkItem != null)
                    {
                        strKey = oLonCP.NetworkItem.Key;
                        netItem = pGetNetItemFromKey(strKey, m_DictNetItems);
                        if (netItem != null)
                        {
                            // this part is for the DefaultAll eLONScopeCP options
                            if (netItem is ILONNetworkNV)
                            {
                                lstCpsToRemove.Add(oLonCP);
                            }
                        }
                        else
                        {
                            oLonCP.NetworkItem = null;
                        }
                    }
                }
            }

            #region clean-up NVs and CPs

            // convert the NVs that are not longer linked to an app point in to CPs
            foreach (ILONNetworkNV oNV in lstNvsToRemove)
            {
                // The new CP takes its value from the NV's linked app point, so that link is
                // copied over before the value is read.
                ILONNetworkCP newCP = oFactory.CreateLONNetworkCP(eLONApplicability.eLONApplicabilityOther, eLONScopeCP.eLONScopeCPDefaultAll, oNV.Type);
                newCP.OnTheNetwork = false;
                pCopyLonItemCommonProperties(oNV, newCP);
                // The app point is known here, because only NVs whose key was found get queued.
                newCP.Value = newCP.NetworkItem.Value;
                // The copied name is cleared, which leaves naming to later steps.
                newCP.Name = "";
                oLONProfile.CPItems.Add(newCP);
                // Unlinking the old NV lets the library string be shown, as the original comment
                // notes.
                oNV.NetworkItem = null;   // we need this to make sure the string from the library is shown
            }

            // convert the CPs that are not longer linked to an app point in to NVs
            foreach (ILONNetworkCP oCP in lstCpsToRemove)
            {
                ILONNetworkNV newNV = oFactory.CreateLONNetworkNV(oCP.Direction, oCP.Type);
                pCopyLonItemCommonProperties(oCP, newNV);
                newNV.Name = "";
                oLONProfile.NVItems.Add(newNV);
                oCP.NetworkItem = null;
            }
            #endregion

            // make sure there are no null values
            foreach (ILONNetworkCP oCP in oLONProfile.CPItems)
            {
                // A CP can still be null after conversion or loading, so it gets its type's
                // default value.
                if (oCP.Value == null)
                {
                    // replace the 'null' value with a type-appropriate default
                    oCP.Value = oCP.Type.GetDefault();
                }
            }
        }

        private void pSyncronizeNVSelfDocs(ILONProfile lonProf, ILONProfileHelper lonProfHelp)
        {
            foreach (ILONNetworkNV nv in lonProf.NVItems)
            {
                nv.SelfDocumentation = lonProfHelp.BuildSelfDocumentation(nv);
            }
        }

        private void pSyncronizeCPSelfDocs(ILONProfile lonProf, ILONProfileHelper lonProfHelper)
        {
            // In LogicConfig mode, CP applicability and self-documentation are left as they are.
            if (lonProf.PluginMode == eLONPluginMode.LogicConfig)
                return;

            foreach (ILONNetworkCP cp in lonProf.CPItems)
            {
                if (cp is ILONTuningCP)
                {
                    bool bHasAssociatedNV = false;
                    ILONTuningCP tunCP = (ILONTuningCP)cp;
                    foreach (ILONNetworkNV linkedNV in tunCP.LinkedItems)
                    {
                        if (linkedNV.OnTheNetwork)
                        {
                            bHasAssociatedNV = true;
                            break;
                        }
                    }

                    // A tuning CP with any linked NV on the network is Runtime, otherwise Config.
                    if (bHasAssociatedNV)
                        tunCP.Applicability = eLONApplicability.eLONApplicabilityRuntime;
                    else
                        tunCP.Applicability = eLONApplicability.eLONApplicabilityConfig;
                }
                else
                {
                    cp.Applicability = eLONApplicability.eLONApplicabilityOther;
                }

                cp.SelfDocumentation = lonProfHelper.BuildSelfDocumentation(cp);
            }
        }

        private void pSyncronizeSystemLonVars(eMeasureSystem oMeasureSystem, ILONProfile lonProf, ILONProfileHelper lonProfHelper)
        {
            int i;

            // calculate if any of your tuning CPs are COV based
            bool bParamTypeIsCOV = false;
            // This is true if any CP at all is COV based, and that decides whether the
            // min-send-time system CP may exist.
            foreach (ILONNetworkCP oCP in lonProf.CPItems)
            {
                if (lonProfHelper.IsCOV(oCP))
                {
                    bParamTypeIsCOV = true;
                    break;
                }
            }

            // go through the system NVs and make sure they are defined in lonProf.NVItems
            ILONDeviceCaps lonDevCaps = lonProf.DeviceCapabilities;
            {
                foreach (ILONNetworkNV oNV in lonDevCaps.GetSystemNVs(oMeasureSystem))
                {
                    i = lonProfHelper.GetLONSystemItemPosition(oNV);
                    // Position -1 means the system item is missing from the profile.
                    if (i == -1)    // if system NV doesn't exist on the device...
                    {
                        oNV.LONIndex = lonProfHelper.GetLonIndexMaxValueNVs() + 1;
                        lonProf.NVItems.Add(oNV);
                    }
                }

                //fix for issue no. 42 and 19 
                // go through the system CPs and make sure they are defined in lonProf.CPItems
                foreach (ILONNetworkCP oCP in lonDevCaps.GetSystemCPs(oMeasureSystem))
                {
                    // The min-send-time CP is added only when some CP is COV based, and removed
                    // otherwise.
                    if (lonProfHelper.IsCPMinSenTime(oCP))
                    {
                        if (bParamTypeIsCOV)
                        {
                            i = lonProfHelper.GetLONSystemItemPosition(oCP);
                            if (i == -1)    // if system CP doesn't exist on the device...
                            {
                                oCP.LONIndex = lonProfHelper.GetLonIndexMaxValueCPs() + 1;
                                lonProf.CPItems.Add(oCP);
                            }
                        }
                        else    // if bParamTypeIsCOV == false
                        {
                            i = lonProfHelper.GetLONSystemItemPosition(oCP);
                            if (i > -1)
                            {
                                // Indices are compacted right after the removal, so no gap is left
                                // in them.
                                lonProf.CPItems.RemoveAt(i);
                                //Build_WeRV1_Part2_LMV.MBD memory BUG FIX
                                lonProfHelper.CompactLonIndexes();
                            }
                        }
                    }
                    else
                    {
                        i = lonProfHelper.GetLONSystemItemPosition(oCP);
                        if (i == -1)    // if system CP doesn't exist on the device...
                        {
                            // Every non-min-send-time system CP is assumed to be a tuning CP;
                            // anything else throws an invalid cast.
                            ILONTuningCP tunCP = (ILONTuningCP)oCP;
                            if (tunCP.AlwaysCreate)
                            {
                                oCP.LONIndex = lonProfHelper.GetLonIndexMaxValueCPs() + 1;
                                lonProf.CPItems.Add(oCP);
                            }
                        }
                    }
                } // end foreach in for system CP
            }
        }
        #endregion
        #region private Methods
        /// <summary>
        /// This method is used for to get the network item from a key
        /// used in synchronize method 
        /// </summary>
        /// <param name="strKey"></param>
        /// <param name="m_DictNetItems"></param>
        /// <returns></returns>
        private INetworkItem pGetNetItemFromKey(string strKey, Dictionary<string, INetworkItem> m_DictNetItems)
        {
            INetworkItem oNetItem = null;
            m_DictNetItems.TryGetValue(strKey, out oNetItem);
            return oNetItem;
        }

        /// <summary>
        /// This method is used for to get the position of LON-CP
        /// used in synchronize method 
        /// </summary>
        /// <param name="oLonCP"></param>
        /// <param name="lonProf"></param>
        /// <returns></returns>
        private int pGetPositionInCPCollection(ILONNetworkCP oLonCP, ILONProfile lonProf)
        {
            int iPosition = -1;
            foreach (ILONNetworkCP cpItem in lonProf.CPItems)
            {
                iPosition++;
                if (cpItem == oLonCP)
                {
                    return iPosition;
                }
            }
            return iPosition;
        }

        /// <summary>
        /// This method is used for to copy the lon item common properties from 
        /// source network item to target network item
        /// used in synchronize method 
        /// </summary>
        /// <param name="oISourceItem"></param>
        /// <param name="oITargetItem"></param>
        private void pCopyLonItemCommonProperties(ILONNetworkItem oISourceItem, ILONNetworkItem oITargetItem)
        {
            ILONNetworkItem Source = oISourceItem;
            ILONNetworkItem Target = oITargetItem;
            Target.Applicability = Source.Applicability;
            Target.Direction = Source.Direction;
            Target.FunctionalBlock = Source.FunctionalBlock;
            Target.Name = Source.Name;
            Target.SelfDocumentation = Source.SelfDocumentation;
            Target.Type = Source.Type;
            Target.NetworkItem = Source.NetworkItem;
            Target.IsSystemVariable = Source.IsSystemVariable;

        }
        #endregion
    }
}
