/*
 * Drives the editing form for a FastMap LON profile, keeping the profile's network variables
 * (NVs), configuration properties (CPs) and functional blocks in step with the Points grid and the
 * other tab pages. Load wires the four tab pages and the grid's CellValidating handler, then fills
 * the grid from the profile and from the network profile's unmapped application points. Grid and
 * button actions then change the shared _profile in place. Most mutating actions end with
 * Syncronizer.SyncronizeCPSelfDocs and a grid refresh, so those two calls must come after the
 * profile changes. ApplyChanges validates the profile and exposes a clone through OutProfile, and
 * GenerateXifFile and ShowDocumentation write files from it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using JALBERIO.FX.Profiles.LON;
using JALBERIO.Common.Types;
using JALBERIO.FX.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.UoM;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.UI.LON.Control;
using JALBERIO.FX.UI.LON.Exception;

namespace JALBERIO.FX.UI.LON
{
    public class LONPlugInFormControllerFastMap   : BaseLONPlugInFormController
    {
        /// <summary>
        /// Reason text that IsValid returns when the on-network NV or CP indexes do not form the
        /// gapless run 0..n-1.
        /// </summary>
        public const string K_ERR_LONINDEX_HOLE = "LONIndex must be consecutive";
        /// <summary>
        /// Reason text that IsValid returns when an on-network item in that run has a null or empty
        /// Name.
        /// </summary>
        public const string K_ERR_EMPTY_NAME = "LONName cannot be empty";

        /// <summary>
        /// The profile edited in place by every action in this controller. Rows, combo cells and
        /// tab pages hold references into it.
        /// </summary>
        private LONProfile _profile;
        private TypeBuilderEx _typeBuilder;
        private DBConnections _connections;
        /// <summary>
        /// Network profile holding the application points. pGetNetworkItemFromName and
        /// pLoadDataGridView cast it to the concrete JALBERIO.FX.Profiles.NetworkProfile, so
        /// another INetworkProfile implementation would raise InvalidCastException there.
        /// </summary>
        private INetworkProfile _networkProfile = null;
        private string _deviceName = "";
        private MeasureSystem _measureSystem;

        /// <summary>
        /// Constructor
        /// </summary>
        /// 
        public LONPlugInFormControllerFastMap(INetworkProfile networkProfile, LONProfile profile, string deviceName, MeasureSystem measureSystem, TypeBuilderEx typeBuilder, DBConnections connections)
        {
            // The constructor only stores its arguments. The null checks on the network profile
            // and the LON profile happen later, in Load.
            _networkProfile = networkProfile;
            _profile = profile;
            _deviceName = deviceName;
            _measureSystem = measureSystem;
            _typeBuilder = typeBuilder;
            _connections = connections;
        }

        #region Public Properties
        /// <summary>
        /// Return LONPlugIn object profile
        /// </summary>
        public override LONProfile Profile
        {
            // Returns the same instance the controller mutates, not a copy, so callers see every
            // change as it is made.
            get
            {
                return _profile;
            }
        }

        /// <summary>
        /// Stays null until ApplyChanges succeeds. It then holds the clone taken at that moment, so
        /// later edits to Profile are not reflected in it until ApplyChanges runs again.
        /// </summary>
        public override LONProfile OutProfile { get { return _OutProfile; } }
        private LONProfile _OutProfile = null;

        /// <summary>
        /// return name of device
        /// </summary>
        public override string DeviceName
        {
            get
            {
                return _deviceName;
            }
        }

        /// <summary>
        /// Return Measure system
        /// </summary>
        public override MeasureSystem MeasureSystem
        {
            get
            {
                return _measureSystem;
            }
        }

        /// <summary>
        /// Return Type Builder
        /// </summary>
        public override TypeBuilderEx TypeBuilder
        {
            get
            {
                return _typeBuilder;
            }
        }

        #endregion

        #region Public methods
        /// <summary>
        /// Load profiles and init log form
        /// </summary>
        public override void Load(LONPlugInForm theForm, DBConnections connections)
        {
            // A profile whose Type is not FastMap is rejected with the same ArgumentNull exception
            // type as a missing profile, so the exception alone does not tell the two cases apart.
            if (_networkProfile == null || _profile == null)
                throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.ArgumentNull);

            if (_profile.Type != eLONProfileType.FastMap)
                throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.ArgumentNull);

            // Each tab page gets the profile and this controller before its own Load runs, so the
            // page can call back into the controller while it loads.
            _pagePoints = theForm.GetTabPagePoints();
            _pagePoints.Profile = _profile;
            _pagePoints.LONPlugInFormController = this;
            _pagePoints.Load();

            _pageFunctionalBlocks = theForm.GetTabPageFunctionalBlocks();
            _pageFunctionalBlocks.Profile = _profile;
            _pageFunctionalBlocks.LONPlugInFormController = this;
            _pageFunctionalBlocks.Load();

            _pageProgramID = theForm.GetTabPageProgramID();
            _pageProgramID.Profile = _profile;
            _pageProgramID.LONPlugInFormController = this;
            _pageProgramID.Load();

            _pageNetworkTuning = theForm.GetTabPageNetworkTuning();
            _pageNetworkTuning.Profile = _profile;
            _pageNetworkTuning.LONPlugInFormController = this;
            _pageNetworkTuning.Load();

            // m_oListTabs is filled in the same order the pages were loaded: points, functional
            // blocks, program ID, network tuning.
            m_oListTabs.Add(_pagePoints);
            m_oListTabs.Add(_pageFunctionalBlocks);
            m_oListTabs.Add(_pageProgramID);
            m_oListTabs.Add(_pageNetworkTuning);

            // The handler is attached before pLoadDataGridView fills the rows, so every later edit
            // to a cell in the grid goes through OnTabPagePointsCellValidatingHandler.
            DataGridViewPoint oGrdNetworkItem = _pagePoints.GetNetworkItemGrid();
            oGrdNetworkItem.LONPlugInFormController = this;
            oGrdNetworkItem.CellValidating += new DataGridViewCellValidatingEventHandler(OnTabPagePointsCellValidatingHandler);
            pLoadDataGridView();
        }

        /// <summary>
        /// Get an item from his pointKey
        /// </summary>
        /// <param name="pointKey">Point Key</param>
        /// <returns>Item</returns>
        private ILONNetworkItem pGetNetworkItemFromPointKey(string pointKey)
        {
            // Searches the NVs before the CPs and returns the first match on NetworkItem.PointKey.
            // It returns null when neither list has that key.
            for (int i = 0; i < _profile.NVItems.Count; i++)
            {
                ILONNetworkItem nv = _profile.NVItems[i];
                if (nv.NetworkItem.PointKey == pointKey)
                    return nv;
            }

            // Reached only when no NV has the key, so an NV wins over a CP that shares the same
            // PointKey.
            for (int i = 0; i < _profile.CPItems.Count; i++)
            {
                ILONNetworkItem cp = _profile.CPItems[i];
                if (cp.NetworkItem.PointKey == pointKey)
                    return cp;
            }

            return null;
        }

        /// <summary>
        /// Get an item from his name
        /// </summary>
        /// <param name="itemName">Item Name</param>
        /// <returns>Item</returns>
        private INetworkItem pGetNetworkItemFromName(string itemName)
        {
            // Linear search by exact, case-sensitive Name over the network profile's items. It
            // returns the first match, or null.
            JALBERIO.FX.Profiles.NetworkProfile networkProfile = (JALBERIO.FX.Profiles.NetworkProfile)_networkProfile;
            for (int i = 0; i < networkProfile.NetworkItems.Count; i++)
            {
                if (networkProfile.NetworkItems[i].Name == itemName)
                    return networkProfile.NetworkItems[i];
            }

            return null;
        }
        
        
        /// <summary>
        /// Check all LONCP with eLONScope.COV and NetworkPoint with PermanentAppPoint if they have LinKedItem
        /// </summary>
        /// <param name="reason">reason</param>
        /// <returns>true/false</returns>
        private bool pCheckCOV(ref string reason)
        {
            // Only network tuning CPs whose scope Utility.IsCOV accepts are checked. Every other
            // CP is skipped. The foreach casts each entry to LONNetworkCP.
            foreach (LONNetworkCP cp in Profile.CPItems)
            {
                if (cp is LONNetworkTuningCP)
                {
                    LONNetworkTuningCP nvCOV = cp as LONNetworkTuningCP;
                    if (!Utility.IsCOV(nvCOV))
                        continue;

                    string msg = "\"{0}\" must be linked to at least a Network Point Output";                    
                    // A null LinkedItem list, an empty list and a list without any on-network NV
                    // all fail with the same message, naming the CP.
                    if (nvCOV.LinkedItem == null)
                    {
                        reason = string.Format(msg, nvCOV.Name);
                        return false;
                    }
                    
                    if (nvCOV.LinkedItem.Count == 0)
                    {
                        reason = string.Format(msg, nvCOV.Name);                    
                        return false;
                    }

                    // Only one linked NV needs OnTheNetwork set. Example: links to NVs with
                    // OnTheNetwork false, true, false pass.
                    bool isLinked = false;
                    foreach (LONNetworkNV item in nvCOV.LinkedItem)
                    {
                        if (item.OnTheNetwork)
                            isLinked = true;
                    }
                    if (!isLinked)
                    {
                        reason = string.Format(msg, nvCOV.Name);
                        return false;
                    }
                }
			}
			// Reached when every COV tuning CP has an on-network linked NV, and also when the
			// profile has no COV CPs at all.
			return true;
		}

        /// <summary>
        /// Verify if a Lon Profile is valid
        /// </summary>
        /// <param name="reason">out reason</param>
        /// <returns>true/false</returns>
        public bool IsValid(ref string reason)
        {
            //#6702 we must call the base validator, in addition to the previous code : if the Profile is not valid, it's useless to keep on 
            LONProfileValidator validator = null;
            // The checks run in this order: the profile's own validator, then the COV links, then
            // index continuity and names. The first failure sets reason and returns.
            if (!Profile.IsValid(ref reason, ref validator))
                return false;
            if (!pCheckCOV(ref reason))
                return false;

            // SortedList.Add throws ArgumentException when two on-network NVs share a LONIndex.
            // That call is outside the try blocks below, so the exception leaves IsValid.
            SortedList<int, LONNetworkNV> orderListNV = new SortedList<int, LONNetworkNV>();

            // Only items with OnTheNetwork set are indexed, so items off the network (LONIndex -1
            // after EnablePoint disables them) never count as a gap.
            for (int i = 0; i < Profile.NVItems.Count; i++)
                if (((LONNetworkNV)Profile.NVItems[i]).OnTheNetwork)
                    orderListNV.Add((int)((LONNetworkNV)Profile.NVItems[i]).LONIndex, (LONNetworkNV)Profile.NVItems[i]);

            //NV
            for (int i = 0; i < orderListNV.Count; i++)
            {
                // orderListNV[i] looks up by key, not by position, so a missing index i throws
                // KeyNotFoundException, which becomes the hole error. Example: on-network indexes
                // 0,1,3 give Count 3, and the lookup of key 2 throws. Indexes 1,2,3 fail at key 0.
                try
                {
                    // A missing name is reported only when it is found before any gap, because the
                    // loop stops at the first failure in ascending index order.
                    if (string.IsNullOrEmpty(orderListNV[i].Name))
                    {
                        reason = K_ERR_EMPTY_NAME;
                        return false;
                    }
                }
                catch (System.Exception)
                {
                    // Any exception from the lookup or from reading Name is reported as a hole,
                    // not only KeyNotFoundException.
                    reason = K_ERR_LONINDEX_HOLE;
                    return false;
                }
            }

            // CPs get the same treatment as NVs, in a separate index range, so an NV and a CP may
            // share an index value.
            SortedList<int, LONNetworkCP> orderListCP = new SortedList<int, LONNetworkCP>();

            // As with NVs, a duplicate LONIndex among on-network CPs makes SortedList.Add throw
            // out of IsValid.
            for (int i = 0; i < Profile.CPItems.Count; i++)
                if (((LONNetworkCP)Profile.CPItems[i]).OnTheNetwork)
                    orderListCP.Add((int)((LONNetworkCP)Profile.CPItems[i]).LONIndex, (LONNetworkCP)Profile.CPItems[i]);

            //CP
            for (int i = 0; i < orderListCP.Count; i++)
            {
                // The key lookup works as for NVs: the CP indexes must be exactly 0..Count-1.
                try
                {
                    if (string.IsNullOrEmpty(orderListCP[i].Name))
                    {
                        reason = K_ERR_EMPTY_NAME;
                        return false;
                    }
                }
                catch (System.Exception)
                {
                    reason = K_ERR_LONINDEX_HOLE;
                    return false;
                }
            }

            return true; 
        }

        /// <summary>
        /// Apply changes into LONProfile
        /// </summary>
        public override bool ApplyChanges()
        {
            // IsValid may fill reason even on success paths inside the base validator, so it is
            // shown only when validation fails.
            string reason = string.Empty;
            if (IsValid(ref reason))
            {
                // Resource indexes are assigned to the live profile before the clone is taken, so
                // both the clone and the edited profile carry them.
                Utility.AssignResourceIndex(_profile);

                //#6450
                _OutProfile = (LONProfile)_profile.Clone();

                return true;
            }
            else
            {
                // On failure OutProfile keeps its previous value, which is null if no earlier
                // apply succeeded.
                MessageBox.Show("Unable to save LONMark profile due to the following error:\n" + reason, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }
        #endregion

        #region Functional Blocks
        /// <summary>
        /// Add functional block
        /// </summary>
        public void AddFunctionalBlock(ListView listFunctionalBlockUI)
        {
            DataGridViewRowFastMap oRow;
            // The count before the dialog marks where the newly added block starts in the list.
            // Example: with 2 blocks before, only the entry at index 2 is added to each combo
            // below.
            int countOldFunctionalBlocks = _profile.FunctionalBlocks.Count;

            // The dialog gets the current block list and supplies the new block through
            // frm.FunctionalBlock. The block is added to the profile only after OK.
            FunctionalBlockForm frm = new FunctionalBlockForm( _profile.FunctionalBlocks);
            if (frm.ShowDialog() == DialogResult.OK)
            {
                // The new block is added to both the profile and the ListView, with the ListView
                // item's Tag referencing the same object. EditFunctionalBlock and
                // RemoveFunctionalBlock read the block back from that Tag.
                Profile.FunctionalBlocks.Add(frm.FunctionalBlock);
                
                ListViewItem item = new ListViewItem();
                item.Tag = frm.FunctionalBlock;
                item.Text = frm.FunctionalBlock.Name;
                listFunctionalBlockUI.Items.Add(item);
                
                DataGridViewPoint oGrdNetworkItem = _pagePoints.GetNetworkItemGrid();              
                LONNetworkItem lonItem = null;

                // Only rows whose functional block cell is a combo box are touched. Other rows
                // keep their cell type and contents.
                for (int i = 0; i < oGrdNetworkItem.RowCount; i++)
                {
                    oRow = (DataGridViewRowFastMap)oGrdNetworkItem.Rows[i];

                    if (oRow.Cells[(int)Convert.ToInt16(eColumnType.FunctionalBlock)] is DataGridViewComboBoxCell)
                    {
                        DataGridViewComboBoxCell oCell = (DataGridViewComboBoxCell)oRow.Cells[(int)Convert.ToInt16(eColumnType.FunctionalBlock)];

                        lonItem = (LONNetworkItem)oRow.LONNetworkItem;
                        // When the profile had no blocks before, the functional block cell of each
                        // on-network row is made editable now, because a first selectable block
                        // exists.
                        if (countOldFunctionalBlocks == 0 && lonItem != null && lonItem.OnTheNetwork)
                            pEnableCell(oRow.Cells[Convert.ToInt32(eColumnType.FunctionalBlock)], true);
                        
                        for (int idxFunctionalBlocks = countOldFunctionalBlocks; idxFunctionalBlocks < _profile.FunctionalBlocks.Count; idxFunctionalBlocks++)
                        {
                            ILONFunctionalBlock item2 = _profile.FunctionalBlocks[idxFunctionalBlocks];
                            // Blocks with Key 0 are never offered in the combos.
                            // RemoveFunctionalBlock also never picks them as the target for moved
                            // points.
                            if (item2.Key != 0)
                                oCell.Items.Add(item2);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Edit functional block
        /// </summary>
        /// <param name="listFunctionalBlockUI">ListView controller</param>
        public void EditFunctionalBlock(ListView listFunctionalBlockUI)
        {
            // Only the first selected item is edited. With nothing selected the method does
            // nothing.
            if (listFunctionalBlockUI.SelectedItems != null && listFunctionalBlockUI.SelectedItems.Count > 0)
            {
                FunctionalBlockForm frm = new FunctionalBlockForm(_profile.FunctionalBlocks);
                // The Tag object is handed to the dialog. Only the ListView text is updated here,
                // and the profile list itself is not touched by this method.
                frm.FunctionalBlock = (LONFunctionalBlock)listFunctionalBlockUI.SelectedItems[0].Tag;
                if(frm.ShowDialog() == DialogResult.OK)
                    listFunctionalBlockUI.SelectedItems[0].Text = frm.FunctionalBlock.Name;
            }
        }

        /// <summary>
        /// Remove functional block
        /// </summary>
        /// <param name="listFunctionalBlockUI">ListView controller</param>
        public void RemoveFunctionalBlock(ListView listFunctionalBlockUI)
        {
            // Only the first selected ListView item is handled. With no selection nothing happens.
            if (listFunctionalBlockUI.SelectedItems != null && listFunctionalBlockUI.SelectedItems.Count > 0)
            {
                LONFunctionalBlock selectedfb = (LONFunctionalBlock)listFunctionalBlockUI.SelectedItems[0].Tag;

                //find other FB
                LONFunctionalBlock otherFB = null;
                // Picks the first block in profile order that has a non-zero Key and is not the
                // selected one. All points of the removed block are moved there.
                for (int i = 0; i < _profile.FunctionalBlocks.Count; i++)
                {
                    //no ever the unassigned one!!!
                    if (_profile.FunctionalBlocks[i].Key != 0)
                    {
                        //not the selected one!!!
                        if (!selectedfb.Equals(_profile.FunctionalBlocks[i]))
                        {
                            otherFB = (LONFunctionalBlock)_profile.FunctionalBlocks[i];
                            break;
                        }
                    }
                }

                //never happens, but a check is good...
                if (otherFB == null)
                {
                    // Reached when the selected block is the only block with a non-zero key.
                    // Nothing is removed in that case.
                    MessageBox.Show("Unable to remove the selected functional block", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // The usage scan only picks which confirmation text is shown. The move below
                // happens whether or not any item used the block.
                bool used = false;
                for (int i = 0; i < Profile.NVItems.Count; i++)
                    if (Profile.NVItems[i].FunctionalBlock != null && Profile.NVItems[i].FunctionalBlock.Equals(selectedfb))
                        used = true;
                for (int i = 0; i < Profile.CPItems.Count; i++)
                    if (Profile.CPItems[i].FunctionalBlock != null && Profile.CPItems[i].FunctionalBlock.Equals(selectedfb))
                        used = true;

                DialogResult res;
                if (used)
                {
                    string msg = "The current Functional block elements will be moved in the functional block [" + otherFB.Name + "], Do you want continue?";
                    res = MessageBox.Show(msg, "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                }
                else
                    res = MessageBox.Show("Do you want remove the current Functional block?", "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                
                // The order is: remove the ListView item, reassign rows and combos, then drop the
                // block from the profile, so no combo keeps offering a block that is gone.
                if (res == DialogResult.Yes)
                {
                    //remove UI reference
                    listFunctionalBlockUI.SelectedItems[0].Remove();

                    //Move references in Points
                    DataGridViewPoint oGrdNetworkItem = _pagePoints.GetNetworkItemGrid();
                    DataGridViewRowFastMap oRow;
                    // Rows are matched when the cell Value is the selected block by reference
                    // (object ==). Both the item and the cell are switched to the other block, and
                    // the selected block is removed from every combo.
                    for (int i = 0; i < oGrdNetworkItem.RowCount; i++)
                    {
                        oRow = (DataGridViewRowFastMap)oGrdNetworkItem.Rows[i];
                        if (oRow.Cells[(int)Convert.ToInt16(eColumnType.FunctionalBlock)] is DataGridViewComboBoxCell)
                        {
                            DataGridViewComboBoxCell oCellFunctionalBlock = (DataGridViewComboBoxCell)oRow.Cells[(int)Convert.ToInt16(eColumnType.FunctionalBlock)];
                            //if the Points are using the selected FB move them ti the oyher FB
                            if (oCellFunctionalBlock.Value == selectedfb)
                            {
                                LONNetworkItem lonItem = (LONNetworkItem)oRow.LONNetworkItem;
                                lonItem.FunctionalBlock = otherFB;
                                oCellFunctionalBlock.Value = otherFB;
                            }
                            //remove the selected FB from the combo
                            oCellFunctionalBlock.Items.Remove(selectedfb);
                        }
                    }

                    _profile.FunctionalBlocks.Remove(selectedfb);
                }
            }
        }
        #endregion

        #region Points
        /// <summary>
        /// Event of enable point by click on DataGridView row
        /// </summary>
        /// <param name="row">Item to enable</param>
        /// <returns>true/false</returns>
        public bool EnablePoint(DataGridViewRowFastMap oRow, bool bEnable)
        {
            // A row either wraps an existing LON item (the first branch) or only an application
            // point with no LON item yet (the else branch, which creates one).
            LONNetworkItem lonItem = (LONNetworkItem)oRow.LONNetworkItem;
            if (lonItem != null)
            {
                // On an FX05 card every application point must stay mapped, so disabling is
                // refused and the pending grid edit is cancelled.
                if (!bEnable && ((LONDeviceCaps)Profile.DeviceCapabilities).LONCardType == JALBERIO.Common.Network.LON.eLONCardType.FX05)
                {
                    oRow.DataGridView.CancelEdit();
                    MessageBox.Show("In case of FX05 device all the application points\nhave to be mapped on the Network.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }
 
                // Enabling is refused when another on-network item of the same kind (CP or NV) in
                // the same functional block has this name, compared with case and surrounding
                // spaces ignored.
                if (bEnable && pIsLonNameDuplicated(lonItem, lonItem.Name))
                {
                    oRow.DataGridView.CancelEdit();
                    MessageBox.Show("It's not possible add this LONMark item to the LON profile because there is already a LONMark item with the same name.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return false;
                }
            }

            if (lonItem != null)
            {
                // OnTheNetwork is set before the index and validation steps, so the validator
                // below sees the item as on the network.
                lonItem.OnTheNetwork = bEnable;
                if (bEnable)
                {
                    //next available nv/cp
                    if (!string.IsNullOrEmpty(lonItem.Name))
                    {
                        // pGetDuplicateName ignores functional blocks and scans both CPs and NVs,
                        // so any other on-network item with this exact name, in any block, makes
                        // the name blank. An empty name instead gets a unique generated one.
                        LONNetworkItem nameDup = pGetDuplicateName(lonItem, lonItem.Name);
                        if (nameDup != null && nameDup.OnTheNetwork)
                            lonItem.Name = "";
                    }
                    else
                        lonItem.Name = Utility.CalculateLONNameUnique(_profile, lonItem);

                    // CPs and NVs are numbered separately. The new item gets one above the value
                    // the matching Utility max function returns. Example: that function returns 4,
                    // so the item gets 5.
                    if (lonItem.IsPermanent)
                        lonItem.LONIndex = Utility.GetLonIndexMaxValueCPs(Profile) + 1;
                    else
                        lonItem.LONIndex = Utility.GetLonIndexMaxValueNVs(Profile) + 1;

                    // The whole profile is checked with the item already added. On failure,
                    // OnTheNetwork and LONIndex are rolled back, but a name changed above stays
                    // changed.
                    LONProfileValidator validator = null;
                    validator = new LONProfileValidator(Profile);
                    if (!validator.IsValid())
                    {
                        lonItem.OnTheNetwork = false;
                        lonItem.LONIndex = -1;
                        MessageBox.Show("Unable to add network variable due to the following error:\n" + validator.GetErrorMessage(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return false;
                    }
                    // Self-docs are resynced here, and again at the end of the method.
                    Syncronizer oSyncronizer = Syncronizer.CreateInstance(_networkProfile, _profile);
                    oSyncronizer.SyncronizeCPSelfDocs(_measureSystem);
                }
                else
                {
                    // Disabling a COV NV first detaches it from its COV CP, passing the CP name
                    // shown in column 6 as the previous name.
                    LONNetworkNV nv = lonItem as LONNetworkNV;
                    if (nv != null)
                    {
                        if (nv.HasCOV)
                        {
                            string strPrevName = null;
                            if (oRow.Cells[6].Value != null)
                                {
                                        strPrevName = oRow.Cells[6].Value.ToString();
                                }
                            UpdateSendOnDelta(oRow, "", strPrevName);
                        }
                    }

                    // Heart-beat links are matched on LONIndex and IsPermanent, so this must run
                    // before LONIndex is reset to -1 below.
                    LONNetworkTuningCP lonCP = _profile.GetReceiveHeartBeatVariable();
                    LONNetworkNV lonNV = null;
                    if (lonCP != null)
                    {
                        foreach (LONNetworkNV item in lonCP.LinkedItem)
                        {
                            if (item.LONIndex == lonItem.LONIndex && lonItem.IsPermanent == item.IsPermanent)
                            {
                                lonNV = item;
                                break;
                            }
                        }
                        if (lonNV != null)
                        {
                            lonNV.HasHeartBeat = false;
                            lonCP.LinkedItem.Remove(lonNV);

                            // When the last linked NV goes, the receive-heart-beat CP is removed
                            // from the profile and the grid, and the CP indexes are compacted so
                            // they stay gapless.
                            if (lonCP.LinkedItem.Count == 0)
                            {
                                MessageBox.Show("It will be removed the \"cpReceiveHeartBeat\" system variable", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);

                                int pos = Utility.GetLONSystemItemPosition(lonCP, _profile);
                                _profile.CPItems.RemoveAt(pos);

                                //remove from the grid in the point tab page
                                DataGridViewPoint dgv = _pagePoints.GetNetworkItemGrid();
                                dgv.RemoveRow(lonCP);

                                Utility.CompactLonIndexes(_profile);
                            }
                        }
                    }

                    // After this the indexes are compacted, so the remaining on-network items
                    // close up the gap and keep the 0..n-1 run that IsValid requires.
                    lonItem.OnTheNetwork = false;
                    lonItem.LONIndex = -1;
                    Utility.CompactLonIndexes(_profile);
                }
            }
            else
            {
                // With no LON item on the row, a new one is built from the application point: a CP
                // when the point IsPermanent, otherwise an NV.
                JALBERIO.FX.Profiles.NetworkItem networkItem = (JALBERIO.FX.Profiles.NetworkItem)oRow.AppPoint;

                if (networkItem.IsPermanent)
                {
                    lonItem = new LONNetworkCP(eLONApplicability.Optional, eLONScopeCP.Private);
                    lonItem.LONIndex = Utility.GetLonIndexMaxValueCPs(Profile) + 1;
                    _profile.CPItems.Add((ILONNetworkCP)lonItem);
                }
                else
                {
                    lonItem = new LONNetworkNV();
                    lonItem.LONIndex = Utility.GetLonIndexMaxValueNVs(Profile) + 1;
                    _profile.NVItems.Add((ILONNetworkNV)lonItem);
                }

                // The new item is fully set up before validation. Its functional block is taken
                // from GetPrimaryFunctionalBlock.
                lonItem.OnTheNetwork = true;
                lonItem.NetworkItem = networkItem;
                lonItem.FunctionalBlock = _profile.GetPrimaryFunctionalBlock(); // #5681 we need a functional block for validation, and for functions to work
                // The name is generated after FunctionalBlock is set, so it is computed with the
                // item already in its block.
                lonItem.Name = Utility.CalculateLONNameUnique(_profile, lonItem);
                           
                string reason = string.Empty;
                LONProfileValidator validator = null;
                // On failure the new item is removed from its list again and the row keeps no LON
                // item.
                bool valid = Profile.IsValid(ref reason, ref validator);
                if (!valid)
                {
                    MessageBox.Show("Unable to add network variable due to the following error:\n" + reason, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    if (networkItem.IsPermanent)
                        _profile.CPItems.Remove((ILONNetworkCP)lonItem);
                    else
                        _profile.NVItems.Remove((ILONNetworkNV)lonItem);
                    bEnable = false;
                    DataGridViewPoint oGrdNetworkItem = _pagePoints.GetNetworkItemGrid();
                    return false;
                }

                // The row is linked to the new item only after validation passes.
                oRow.LONNetworkItem = lonItem;
                Syncronizer oSyncronizer = Syncronizer.CreateInstance(_networkProfile, _profile);
                oSyncronizer.SyncronizeCPSelfDocs(_measureSystem);
            }

            // True only when an existing item was disabled. For NVs with a member index, the
            // member index and self-doc are cleared.
            if (!bEnable)
            {
                if (Utility.HasMemberIndex(oRow.LONNetworkItem))
                {
                    LONNetworkNV nv = (LONNetworkNV)oRow.LONNetworkItem;
                    nv.FBIndex = -1;
                    nv.SelfDocumentation = "";
                }
            }

            // The final sync and refresh run on every successful path, so all rows reflect any
            // indexes, names or links changed above.
            Syncronizer sync = Syncronizer.CreateInstance(_networkProfile, _profile);
            sync.SyncronizeCPSelfDocs(_measureSystem);
            pRefreshDataGrid();
            return true;
        }

        /// <summary>
        /// Update the functional block of the network item
        /// </summary>
        /// <param name="oRow">Selected Row</param>
        /// <param name="nameFunctionalBlock">Name of the functional block</param>
        /// <returns>True if the selected element is unique in the functional bolck, false in the worng case</returns>
        public bool UpdateFunctionalBlock(DataGridViewRowFastMap row, string nameFunctionalBlock)
        {
            // Returns false only when the item has a member index and its recomputed self-doc is
            // not unique in the profile. The new block stays assigned even then.
            bool valid = true;
            LONNetworkItem item = (LONNetworkItem)row.LONNetworkItem;
            // The block is looked up by name, and both the cell and the item get the same returned
            // object.
            ILONFunctionalBlock fb = _profile.GetFunctionalBlockFromName(nameFunctionalBlock);
            row.Cells[(int)Convert.ToInt16(eColumnType.FunctionalBlock)].Value = fb;
            item.FunctionalBlock = fb;
            // The self-doc is rebuilt for the new block: through Utility.CalculateNVSelfDoc for
            // NVs, and through LONNetworkFactory for CPs.
            if (item is LONNetworkNV)
            {
                item.SelfDocumentation = Utility.CalculateNVSelfDoc((LONNetworkNV)item, _profile);
            }
            else
            {
                LONNetworkFactory lonFactory = new LONNetworkFactory(_measureSystem);
                item.SelfDocumentation = lonFactory.BuildSelfDocumentation((LONNetworkCP)item, _profile);
            }
            // Uniqueness is checked only for items that have a member index, after the self-doc
            // has been recomputed with the new block.
            if (Utility.HasMemberIndex(item))
            {
                valid = Utility.IsNVSelfDocUnique((LONNetworkNV)item, _profile);
            }
            if (!valid)
            {
                MessageBox.Show("\"Member Index\" must be unique within the same Functional Block", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            // The row is refreshed in both cases, so the grid shows the block and self-doc now on
            // the item.
            row.Refresh();
            return valid;
        }

        /// <summary>
        /// Update the LON Index
        /// </summary>
        /// <param name="oRow">Selected Row</param>
        /// <param name="newValue">The new LON index</param>
        public void UpdateIndex(DataGridViewRowFastMap row, int newValue)
        {
            // Get the row being edited and its LONNetworkItem
            LONNetworkItem rowLonItem = (LONNetworkItem)row.LONNetworkItem;
            // Get the LON Item if any that has the requested LON Index
            LONNetworkItem otherLonItem = pGetDuplicateLonIndex(rowLonItem, newValue);
            // If an item was found then we have to do some extra work to reset its Index
            if (otherLonItem != null)
            {
                // A swap is offered only when both items are on the network. When the clash is
                // with an off-network item, the new value is applied and that item keeps the same
                // index.
                if (otherLonItem.OnTheNetwork && rowLonItem.OnTheNetwork)
                {
                    string strMsg = "There is another LONMark item with the same index. Do you want swap the index values?";
                    DialogResult drQuestion = MessageBox.Show(strMsg, "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                    if (drQuestion == DialogResult.No)
                    {
                        row.Cells[(int)Convert.ToInt16(eColumnType.LONIndex)].Value = rowLonItem.LONIndex;
                        return;
                    }
                    // For a swap, the other item and its grid cell take this item's old index
                    // before this item's index is overwritten. Example: A=2 set to 5 while B=5
                    // leaves A=5, B=2.
                    DataGridViewRowFastMap oOtherRow = pGetRowFromItem(otherLonItem);
                    oOtherRow.Cells[(int)Convert.ToInt16(eColumnType.LONIndex)].Value = rowLonItem.LONIndex;
                    otherLonItem.LONIndex = rowLonItem.LONIndex;
                }
            }
            // Set the value of thw index to the spcified value
            rowLonItem.LONIndex = newValue;
            // resynchronize the SelfDocs
            Syncronizer oSyncronizer = Syncronizer.CreateInstance(_networkProfile, _profile);
            // Self-docs are resynced and the grid is refreshed after every index change, including
            // a swap.
            oSyncronizer.SyncronizeCPSelfDocs(_measureSystem);
            // refresh the grid
            pRefreshDataGrid();
        }

        /// <summary>
        /// Enable heart beat
        /// </summary>
        /// <param name="oRow">Selected row</param>
        /// <param name="checked">Status receive heart beat</param>
        /// <returns>true/false</returns>
        public bool EnableReceiveHeartBeat(DataGridViewRowFastMap row, bool enable)
        {
            // The grid is fetched up front so the receive-heart-beat CP row can be added or
            // removed below.
            DataGridViewPoint dgv = _pagePoints.GetNetworkItemGrid();

            LONNetworkItem lonItem = (LONNetworkItem)row.LONNetworkItem;
            // Only input NVs take part. For any other row the method just resyncs the self-docs
            // and returns true.
            if (lonItem is LONNetworkNV && lonItem.Direction == eDirection.Input)
            {
                // The profile holds at most one receive-heart-beat CP. It is created when the
                // first NV enables heart beat and removed when the last one disables it.
                LONNetworkTuningCP network = _profile.GetReceiveHeartBeatVariable();

                //2011/11/08 - added check max number of the CPs in the LON NODE
                if (enable && network == null)
                {
                    // A trial CP, with this NV linked, is added only to run the validator, and is
                    // removed again whether or not validation passes. The real CP is created in
                    // the next block.
                    network = pCreateLonCPReceiveHeartBeat();
                    network.LONIndex = Utility.GetLonIndexMaxValueCPs(_profile) + 1;
                    network.LinkedItem.Add((LONNetworkNV)lonItem);
                    _profile.CPItems.Add(network);

                    LONProfileValidator validator = new LONProfileValidator(Profile);
                    if (!validator.IsValid())
                    {
                        string reason = null;
                        // When any of the three CP-limit flags is set, a fixed message about the
                        // CP count is shown. Otherwise the validator's own error text is used.
                        if (validator.IsValidMaxNumCP || validator.IsValidMaxCPFileSize || validator.IsValidMaxCPStorage)
                        {
                            reason += "Impossible enabling \"Receive Heart Beat\" on this network variable because it would cause exceeding maximum number allowed of CP";
                        }
                        else
                        {
                            reason += "Impossible enabling \"Receive Heart Beat\" on this network variable due to the following error:\n" + validator.GetErrorMessage();
                        }

                        MessageBox.Show(reason, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);

                        _profile.CPItems.Remove(network);
                        network = null;
                        return false;
                    }
                    else
                    {
                        _profile.CPItems.Remove(network);
                        network = null;
                    }
                }

                // Calling this with the NV's current heart-beat state throws
                // ProfileObjectNotValid, so callers must only pass a real change.
                if (((LONNetworkNV)lonItem).HasHeartBeat != enable)
                {
                    // Reached with no CP both after a passed trial and when enabling without any
                    // CP before. The CP gets the next CP index and its own grid row.
                    if (network == null)
                    {
                        MessageBox.Show("It will be created the \"cpReceiveHeartBeat\" system variable", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        network = pCreateLonCPReceiveHeartBeat();
                        network.LONIndex = Utility.GetLonIndexMaxValueCPs(_profile) + 1;
                        _profile.CPItems.Add(network);

                        //add the new row to the grid in the point tab page
                        dgv.Rows.Add(new DataGridViewRowFastMap(_profile, network, _measureSystem));
                    }

                    // Linking an NV that is already linked, or unlinking one that is not, throws
                    // rather than being ignored.
                    if (enable)
                    {
                        if (!network.LinkedItem.Contains((LONNetworkNV)lonItem))
                            network.LinkedItem.Add((LONNetworkNV)lonItem);
                        else
                            throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.ProfileObjectNotValid);
                    }
                    else
                    {
                        if (network.LinkedItem.Contains((LONNetworkNV)lonItem))
                        {
                            network.LinkedItem.Remove((LONNetworkNV)lonItem);
                        }
                        else
                            throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.ProfileObjectNotValid);

                        // Removing the last link drops the CP from the profile and the grid, and
                        // the CP indexes are compacted so they stay gapless.
                        if (network.LinkedItem.Count == 0)
                        {
                            MessageBox.Show("It will be removed the \"cpReceiveHeartBeat\" system variable", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);

                            int pos = Utility.GetLONSystemItemPosition(network, _profile);
                            _profile.CPItems.RemoveAt(pos);

                            //remove from the grid in the point tab page
                            dgv.RemoveRow(network);
                            Utility.CompactLonIndexes(_profile);
                            pRefreshDataGrid();
                        }
                    }
                }
                else
                    throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.ProfileObjectNotValid);

                ((LONNetworkNV)lonItem).HasHeartBeat = enable;
            }

            // Runs on every path that returns true, including rows that are not input NVs.
            Syncronizer sync = Syncronizer.CreateInstance(_networkProfile, _profile);
            sync.SyncronizeCPSelfDocs(_measureSystem);

            return true;
        }

        /// <summary>
        /// Update send on delta
        /// </summary>
        /// <param name="oRow">Selected row</param>
        /// <param name="udt">UDT selected</param>
        /// <returns>true/false</returns>
        public bool UpdateSendOnDelta(DataGridViewRowFastMap oRow, string name, string strPrevName)
        {
            // The COV NVO limit is checked only when linking to a COV CP. Unlinking with an empty
            // name always proceeds.
            if (name != "")
            {
                LONProfileValidator validator = new LONProfileValidator(_profile);

                if (!validator.CanAddCovNVO())
                {
                    string message = "Cannot enable \"Change of Value\" for this NV due to the following reason:\n" + "Exceeded \"Change of Value\" NVOs count";
                    MessageBox.Show(message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return false;
                }
            }

            // The row must hold an NV. The cast throws for a CP row.
            LONNetworkNV NV = (LONNetworkNV)oRow.LONNetworkItem;

            LONNetworkTuningCP cpCOV = null;
            // The NV is detached from its previous COV CP, found by the name the caller passes,
            // before any new link is made.
            if (strPrevName != null)
                cpCOV = Utility.GetCovFromName(_profile, strPrevName);
            if (cpCOV != null)
                cpCOV.LinkedItem.Remove(NV);

			// A non-empty name sets HasCOV even when no tuning CP of that name exists. Column 6
			// and the link are updated only when the CP is found.
			if (!string.IsNullOrEmpty(name))
			{
				NV.HasCOV = true;
				cpCOV = _profile.GetTuningNetworkItemFromName(name);
				if (cpCOV != null)
				{
					oRow.Cells[6].Value = cpCOV;
					cpCOV.LinkedItem.Add(NV);
				}
			}
			else
			{
				// Clearing leaves column 6 unchanged. EnablePoint and RemoveNetworkVariable call
				// this with "" to detach the NV.
				NV.HasCOV = false;
			}
			Syncronizer sync = Syncronizer.CreateInstance(_networkProfile, _profile);
			sync.SyncronizeCPSelfDocs(_measureSystem);
			return true;
		}

		/// <summary>
		/// Update the long node description text box
		/// </summary>
		/// <param name="txtLongNodeDescription"></param>
		/// <param name="text"></param>
		public void UpdateLongNodeDescription(TextBox txtLongNodeDescription, string text)
		{
			// Build first part of self doc string  "&3.4@100,101,"
			string strDeviceSelfDoc = "&3.4@";
			// The key and the name are joined with no separator, and a comma follows each block.
			// Example: blocks (1,"X") and (2,"Y") give "&3.4@1X,2Y," before trimming.
			for (int i = 0; i < _profile.FunctionalBlocks.Count; i++)
			{
				strDeviceSelfDoc = strDeviceSelfDoc + _profile.FunctionalBlocks[i].Key + _profile.FunctionalBlocks[i].Name + ",";
			}
			// Removes the trailing comma. With no functional blocks it removes the '@' instead,
			// leaving "&3.4".
			strDeviceSelfDoc = strDeviceSelfDoc.Substring(0, strDeviceSelfDoc.Length - 1);
			// add description ewith semicolon at the beginning
			strDeviceSelfDoc = strDeviceSelfDoc + ";" + text;
			// The profile's DeviceSelfDoc and the text box both receive the whole composed string,
			// not just the user's text.
			_profile.DeviceSelfDoc = strDeviceSelfDoc;
			txtLongNodeDescription.Text = strDeviceSelfDoc;
		}
		#endregion

		#region Button actions
		/// <summary>
		/// Generate XIF file
		/// </summary>
		public override void GenerateXifFile()
        {
            // Nothing is written unless IsValid passes. The failure message shows the reason
            // IsValid returned.
            string reason = string.Empty;
            if (IsValid(ref reason))
            {
                SaveFileDialog saveFileDialog = new SaveFileDialog();
                saveFileDialog.Filter = "XIF files|*.XIF";                

                if (saveFileDialog.ShowDialog() != DialogResult.OK)
                    return;

                // Self-docs are resynced before either file is written, so both files see the
                // current values.
                Syncronizer oSyncronizer = Syncronizer.CreateInstance(_networkProfile, _profile);
                oSyncronizer.SyncronizeCPSelfDocs(this.MeasureSystem);

				string xmlFileName = saveFileDialog.FileName;
				// The companion file name is upper-cased and its extension swapped. Example:
				// "C:\\out\\node.xif" becomes "C:\\OUT\\NODE_UCPTS.XML".
				xmlFileName = xmlFileName.ToUpper().Replace(".XIF", "_UCPTS.XML");
				new LONFactory().CreateUCPTsBuilder(Profile, (JALBERIO.Common.UoM.eMeasureSystem)MeasureSystem).SaveBackwardCompatibility(xmlFileName);
				// Only the part after the last backslash is stored, for example "NODE_UCPTS.XML".
				// It is set on Profile before the profile is passed to XifBuilder.Save.
				Profile.CPUserFile = xmlFileName.Substring(xmlFileName.LastIndexOf('\\') + 1);
				
				// The builder gets the path as chosen in the dialog, not the upper-cased one.
				// xmlFileName is reused for Save's return value.
				XifBuilder xifBuilder = new XifBuilder(_connections, saveFileDialog.FileName, _deviceName);
                xmlFileName = xifBuilder.Save(_networkProfile, Profile);

                // An empty return from Save shows no message at all, neither success nor error.
                if (xmlFileName != string.Empty)
                    MessageBox.Show("XIF File \"" + xmlFileName + "\" generated correctly", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
                MessageBox.Show("Unable to generate XIF File, Error description: " + reason, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// Generate Documentation
        /// </summary>
        public override void ShowDocumentation()
        {
            // The documentation is written without running IsValid first, unlike the XIF export.
            SaveFileDialog saveFileDialog = new SaveFileDialog();

            // Intialize the SaveFileDialog to specify the DOC and RTF extensions.
            saveFileDialog.Filter = "Word files (*.DOC)|*.DOC|Rich Text files (*.RTF)|*.RTF";

            if (saveFileDialog.ShowDialog() != DialogResult.OK)
                return;

            DocumentationBuilder builder = new DocumentationBuilder(Profile, saveFileDialog.FileName, MeasureSystem);
            try
            {
                // A false return and a thrown exception produce different messages. Exceptions
                // show their own Message text.
                if (builder.Write())
                    MessageBox.Show("Documentation File generated correctly", "Save File", MessageBoxButtons.OK, MessageBoxIcon.None);
                else
                    MessageBox.Show("Documentation File not generated", "Save File", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }catch (System.Exception e)
            {
                MessageBox.Show(e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        #endregion
        #region Private Methods

        /// <summary>
        /// Create LONCP_ReceiveHeartBeat
        /// </summary>
        /// <returns>LONCP object</returns>
        private LONNetworkTuningCP pCreateLonCPReceiveHeartBeat()
        {
            // Copies the first system CP in the device capabilities that
            // Utility.IsReceiveHeartBeat accepts. It returns null when there is none.
            LONNetworkTuningCP lonCP = null;

            LONNetworkTuningCP originalLonCP = null;
            LONDeviceCaps deviceCaps = (LONDeviceCaps)_profile.DeviceCapabilities;
            foreach (LONNetworkCP item in deviceCaps.SystemCPs)
            {
                if(Utility.IsReceiveHeartBeat(item))
                {
                    originalLonCP = (LONNetworkTuningCP)item;
                    break;
                }
            }

            if (originalLonCP != null)
            {
                // A new CP is built from the capability template, so the template list itself is
                // never added to the profile.
                lonCP = new LONNetworkTuningCP(originalLonCP);
            }

            return lonCP;
        }

        /// <summary>
        /// Is the LONCPs_MinSendTime to be removed??? Check all normal cps!
        /// </summary>
        /// <param name="lonCpMinSendTime">The LONCPs_MinSendTime to be removed</param>
        /// <returns>Tru if the LONCPs_MinSendTime to be removed</returns>
        private bool pMustRemoveLonCPMinSendTime(out LONNetworkCP lonCpMinSendTime)
        {
            // Returns true only when no COV CP is left in the profile. lonCpMinSendTime is then
            // the first CP that IsCPMinSenTime accepts, or null.
            bool existsLonCOV = false;
            lonCpMinSendTime = null;

            //if there is at least one LONCP with COV in the profile then do not remove LONCP_MinSendTime
            LONNetworkCP lonCP;
            // The caller removes the COV CP from CPItems before calling this, so only the
            // remaining CPs count here.
            foreach (LONNetworkCP item in _profile.CPItems)
            {
                lonCP = (LONNetworkCP)item;
                if (Utility.IsCOV(lonCP))
                {
                    existsLonCOV = true;
                    break;
                }
            }

            //search for LONCP_MinSendTime and then exit
            if (!existsLonCOV)
            {
                foreach (LONNetworkCP item in _profile.CPItems)
                {
                    lonCP = (LONNetworkCP)item;

                    // Skip this CP if it's not a MinSendTime CP 
                    if (!Utility.IsCPMinSenTime(lonCP))
                        continue;

                    lonCpMinSendTime = lonCP;
                    break;
                }
            }

            // When a COV CP still exists, the method returns false and the out value stays null.
            return !existsLonCOV;
        }

        /// <summary>
        /// Add network variable
        /// </summary>
        public void AddNetworkVariable()
        {
            // The dialog creates the item. After OK it is added to the NV or CP list first, and
            // its self-doc is built afterwards.
            DataGridViewPoint oGrdNetworkItem = _pagePoints.GetNetworkItemGrid();
            ManageNetworkItemForm item = new ManageNetworkItemForm(_typeBuilder, _measureSystem, _profile); 
            if (item.ShowDialog() == DialogResult.OK)
            {
                LONNetworkFactory f = new LONNetworkFactory(_measureSystem); 
                if (item.NetworkItem is LONNetworkNV)
                {
                    _profile.NVItems.Add((LONNetworkNV)item.NetworkItem);
                    item.NetworkItem.SelfDocumentation = f.BuildSelfDocumentation((LONNetworkNV)item.NetworkItem, _profile);
                }
                else
                {
                    _profile.CPItems.Add((LONNetworkCP)item.NetworkItem);
                    item.NetworkItem.SelfDocumentation = f.BuildSelfDocumentation((LONNetworkCP)item.NetworkItem, _profile);
                }

				// Adding a COV tuning CP may also need a min-send-time system CP. That CP is
				// copied from the template returned by MustCreateLonCPMinSendTime.
				if (item.NetworkItem is LONNetworkTuningCP)
				{
					LONNetworkTuningCP cp = (LONNetworkTuningCP)item.NetworkItem;
					if (Utility.IsCOV(cp))
					{
						LONNetworkCP lonCPMinSendTime = null;
						if (Utility.MustCreateLonCPMinSendTime(_profile, out lonCPMinSendTime))
						{
							MessageBox.Show("It will be created the \"cpMinSendTime\" system variable", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
							// The copy gets the next CP index, joins the profile, gets its own
							// self-doc and grid row, and is added before the new item's row.
							LONNetworkTuningCP cpMinSendTime = new LONNetworkTuningCP(lonCPMinSendTime);
							cpMinSendTime.LONIndex = Utility.GetLonIndexMaxValueCPs(_profile) + 1;
							_profile.CPItems.Add(cpMinSendTime);
							cpMinSendTime.SelfDocumentation = f.BuildSelfDocumentation(cpMinSendTime, _profile);
							oGrdNetworkItem.Rows.Add(new DataGridViewRowFastMap(_profile, cpMinSendTime, _measureSystem));
						}
                    }
				}

               	// The new item's row is added last, then the grid is refreshed and re-sorted with
               	// the grid's own CustomSort.
               	oGrdNetworkItem.Rows.Add(new DataGridViewRowFastMap(Profile, item.NetworkItem, _measureSystem));
                pRefreshDataGrid();
                oGrdNetworkItem.CustomSort();
            }
        }

        /// <summary>
        /// Edit network variable
        /// </summary>
        /// <param name="oRow">Selected row</param>
        public void EditNetworkVariable(DataGridViewRowFastMap row)
        {
            ManageNetworkItemForm item = new ManageNetworkItemForm(_typeBuilder, _measureSystem, _profile);
            // The dialog gets the row's own item. After OK only the grid is refreshed, with no
            // resync of the self-docs here.
            item.NetworkItem = (LONNetworkItem)row.LONNetworkItem;
            if (item.ShowDialog() == DialogResult.OK)
            {
                pRefreshDataGrid();
            }
        }

        /// <summary>
        /// Remove network variable
        /// </summary>
        /// <param name="row">Selected row</param>
        public void RemoveNetworkVariable(DataGridViewRowFastMap row)
        {
            // Rows without a LON item (unmapped application points) cannot be removed. Removal
            // asks for confirmation, with No as the default button.
            DataGridViewPoint oGrdNetworkItem = _pagePoints.GetNetworkItemGrid();
            if (row.LONNetworkItem != null)
            {
                if (MessageBox.Show("Do you want remove the current item?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                {
                    // A COV NV is detached from its COV CP before the removal checks, using the CP
                    // name shown in column 6.
                    LONNetworkNV nv = row.LONNetworkItem as LONNetworkNV;
                    if (nv != null)
                    {
                        if (nv.HasCOV)
                        {
                            string strPrevName = null;
                            if (row.Cells[6].Value != null)
								strPrevName = row.Cells[6].Value.ToString();
							
							UpdateSendOnDelta(row, "", strPrevName);
                        }
                    }

                    // IsPermanent marks the item as a CP, as in EnablePoint. The three system CPs
                    // are refused with an error and nothing else is removed.
                    if (row.LONNetworkItem.IsPermanent)
                    {
                        if (row.LONNetworkItem.Equals(_profile.GetMinSendTimeVariable()))
                            MessageBox.Show("Unable to remove Min Send Time Variable", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        else if (row.LONNetworkItem.Equals(_profile.GetReceiveHeartBeatVariable()))
                            MessageBox.Show("Unable to remove Receive Heart Beat Variable", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        else if(row.LONNetworkItem.Equals(_profile.GetSendHeartBeatVariable()))
                            MessageBox.Show("Unable to remove Send Heart Beat Variable", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        else
                        {
                        _profile.CPItems.Remove((LONNetworkCP)row.LONNetworkItem);

						LONNetworkCP lonCPMinSendTime = null;

						// After a COV CP is removed, the min-send-time CP goes too when no other
						// COV CP remains.
						LONNetworkTuningCP lonCPCOV = row.LONNetworkItem as LONNetworkTuningCP;
						if (lonCPCOV != null && Utility.IsCOV(lonCPCOV))
						{
							if (pMustRemoveLonCPMinSendTime(out lonCPMinSendTime))
							{
								MessageBox.Show("It will be removed the \"cpMinSendTime\" system variable", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
								int pos = Utility.GetLONSystemItemPosition(lonCPMinSendTime, _profile);
								_profile.CPItems.RemoveAt(pos);
								oGrdNetworkItem.RemoveRow(lonCPMinSendTime);
							}
						}
                        // The CP indexes are compacted before the row is removed, then the
                        // self-docs are resynced and the grid is refreshed.
                        Utility.CompactLonIndexes(_profile);
                        oGrdNetworkItem.Rows.Remove(row);

                    Syncronizer oSyncronizer = Syncronizer.CreateInstance(_networkProfile, _profile);
                    oSyncronizer.SyncronizeCPSelfDocs(_measureSystem);
                        pRefreshDataGrid();
                        }
                    }
                    else
                    {
                        // System NVs are refused. Other NVs are removed from the profile and the
                        // grid before the heart-beat CP is cleaned up.
                        if (((LONNetworkItem)row.LONNetworkItem).IsSystemVariable)
                            MessageBox.Show("Unable to remove System LONMark Variable", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        else
                        {
                            _profile.NVItems.Remove((LONNetworkNV)row.LONNetworkItem);
                            oGrdNetworkItem.Rows.Remove(row);

                            // remove References to the NV from the SELF_DOC_NV_INFO of the cp_ReceiveHeartbeat
                            LONNetworkTuningCP network = _profile.GetReceiveHeartBeatVariable();
                            LONNetworkNV nv2 = null;
                            // Nothing more is needed when no receive-heart-beat CP exists or the
                            // removed NV was not linked to it.
                            if (network != null)
                            {
                                foreach (LONNetworkNV item in network.LinkedItem)
                                {
                                    // The NV has already been removed, but the indexes are
                                    // compacted only below, so no other NV holds its index yet.
                                    if (item.LONIndex == ((LONNetworkItem)row.LONNetworkItem).LONIndex && item.IsPermanent == row.LONNetworkItem.IsPermanent)
                                    {
                                        nv2 = item;
                                        break;
                                    }
                                }

                                if (nv2 != null)
                                {
                                    network.LinkedItem.Remove(nv2);

                                    // The last link gone means the heart-beat CP is removed, with
                                    // the indexes compacted right away and again after this block.
                                    if (network.LinkedItem.Count == 0)
                                    {
                                        MessageBox.Show("It will be removed the \"cpReceiveHeartBeat\" system variable", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);

                                        int pos = Utility.GetLONSystemItemPosition(network, _profile);
                                        _profile.CPItems.RemoveAt(pos);
                                        Utility.CompactLonIndexes(_profile);

                                        //remove from the grid in the point tab page
                                        oGrdNetworkItem.RemoveRow(network);
                                    }
                                }
                            }
                            Utility.CompactLonIndexes(_profile);

                        Syncronizer oSyncronizer = Syncronizer.CreateInstance(_networkProfile, _profile);
                        oSyncronizer.SyncronizeCPSelfDocs(_measureSystem);
                            pRefreshDataGrid();
                        }
                    }
                }
            }
        }
        #endregion
        #region Private Methods for DataGridView Management

        /// <summary>
        /// Initialize a DataGridViewCell on Cell Validating
        /// </summary>
        private void pEnableCell(DataGridViewCell cell, bool enable)
        {
            // Disabling makes the cell read-only and colours it with the grid's disabled colour.
            // Enabling reverses both.
            cell.Style.SelectionBackColor = enable ? DataGridViewRowPoint.GetBackColorEnable() : DataGridViewRowPoint.GetBackColorDisable();
            cell.Style.BackColor = enable ? DataGridViewRowPoint.GetBackColorEnable() : DataGridViewRowPoint.GetBackColorDisable();
            cell.ReadOnly = !enable;
        }

        /// <summary>
        /// Check is there is at least one LONNetworkTuningCP with type "COV" and is the same type of item
        /// Then the operator can enable the cell "Send on delta"
        /// </summary>
        /// <param name="item">Item to check</param>
        /// <returns>true/false</returns>
        private bool pCanEnableSendOnDeltaCell(LONNetworkItem item)
        {
            // True when at least one COV tuning CP has the same Type.NumericID as the item's
            // application point. Items with no application point always give false.
            List<LONNetworkTuningCP> listItems = Profile.GetLONNetworkTuningCPList();
            for (int i = 0; i < listItems.Count; i++)
            {
                if (Utility.IsCOV(listItems[i]) && item.NetworkItem != null && item.NetworkItem.Type.NumericID == listItems[i].Type.NumericID)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Get LONNetworkItem from his name
        /// </summary>
        /// <param name="item"> LON item</param>
        /// <param name="name">name to search</param>
        /// <returns>LON Item</returns>
        private LONNetworkItem pGetDuplicateName(LONNetworkItem item, string name)
        {
            // An empty name never matches. The item is compared by Equals, and CPs are searched
            // before NVs, with no check of OnTheNetwork or functional block.
            if (name != "")
            {
                for (int i = 0; i < _profile.CPItems.Count; i++)
                {
                    if (!item.Equals(_profile.CPItems[i]) && _profile.CPItems[i].Name == name)
                        return (LONNetworkItem)_profile.CPItems[i];
                }

                for (int i = 0; i < _profile.NVItems.Count; i++)
                {
                    if (!item.Equals(_profile.NVItems[i]) && _profile.NVItems[i].Name == name)
                        return (LONNetworkItem)_profile.NVItems[i];
                }
            }

            return null;
        }

        /// <summary>
        /// Get LONNetworkItem from his LON Index
        /// </summary>
        /// <param name="item">LON Item</param>
        /// <param name="lonIndex">LON Index</param>
        /// <returns></returns>
        private LONNetworkItem pGetDuplicateLonIndex(LONNetworkItem item, int lonIndex)
        {
            // Only the item's own kind is searched, since CPs and NVs have separate index ranges.
            // Off-network items are included, and an item of neither kind gives null.
            if (item is LONNetworkCP)
            {
                for (int i = 0; i < _profile.CPItems.Count; i++)
                {
                    LONNetworkItem otherLONItem = (LONNetworkItem)_profile.CPItems[i];
                    if (!item.Equals(otherLONItem))
                        if (otherLONItem.LONIndex == lonIndex)
                            return otherLONItem;
                }
            }
            else if (item is LONNetworkNV)
            {
                for (int i = 0; i < _profile.NVItems.Count; i++)
                {
                    LONNetworkItem otherLONItem = (LONNetworkItem)_profile.NVItems[i];
                    if (!item.Equals(otherLONItem))
                        if (otherLONItem.LONIndex == lonIndex)
                            return otherLONItem;
                }
            }
            return null;
        }

        /// <summary>
        /// Get The DataGridViewRow from a LONNetworkItem
        /// </summary>
        /// <param name="item">LONItem</param>
        /// <returns>The DataGridViewRow</returns>
        private DataGridViewRowFastMap pGetRowFromItem(LONNetworkItem item)
        {
            // Linear search of the Points grid by Equals on each row's LON item. Rows with no item
            // are skipped, and null is returned when nothing matches.
            DataGridViewPoint oGrid = _pagePoints.GetNetworkItemGrid();
            LONNetworkItem rowItem;
            for (int i = 0; i < oGrid.Rows.Count; i++)
            {
                rowItem = (LONNetworkItem)((DataGridViewRowFastMap)oGrid.Rows[i]).LONNetworkItem;
                if (rowItem != null)
                {
                    if (rowItem.Equals(item))
                        return (DataGridViewRowFastMap)oGrid.Rows[i];
                }
            }
            return null;
        }

        /// <summary>
        /// Refresh DataGrid
        /// </summary>
        private void pRefreshDataGrid()
        {
            // The cast assumes the Points page holds the FastMap grid type. Another grid type
            // would raise InvalidCastException here.
            DataGridViewPointFastMap dgv = (DataGridViewPointFastMap)_pagePoints.GetNetworkItemGrid();
            dgv.RefreshGrid();
        }
        
        /// <summary>
        /// Load DataGridView
        /// </summary>
        private void pLoadDataGridView()
        {
            // The scroll position is saved before the rows are rebuilt and restored after them.
            // The grid is hidden while it loads, to avoid painting.
            DataGridViewPoint oGrdNetworkItem = _pagePoints.GetNetworkItemGrid();

            // HACK #1761 for some reason, reloading the DataGridView Screws up the current Sort
            // Save the current sort settings
            DataGridViewColumn currentSortColumn = oGrdNetworkItem.SortedColumn;
            SortOrder currentSortOrder = oGrdNetworkItem.SortOrder;
            // save the current scroll position
            int currentFirstDisplayRow = oGrdNetworkItem.FirstDisplayedScrollingRowIndex;

            // END HACK

            // #5681 Hide the grid during LOAD to prevent painting
            oGrdNetworkItem.Hide();

            // Rows are added in this order: profile NVs, profile CPs, then network-profile points
            // that no LON item maps to yet.
            oGrdNetworkItem.Rows.Clear();
            for (int i = 0; i < Profile.NVItems.Count; i++)
                oGrdNetworkItem.Rows.Add(new DataGridViewRowFastMap(Profile, Profile.NVItems[i], _measureSystem));

            for (int i = 0; i < Profile.CPItems.Count; i++)
                oGrdNetworkItem.Rows.Add(new DataGridViewRowFastMap(Profile, Profile.CPItems[i], _measureSystem));

            LONNetworkItem item = null;
            JALBERIO.FX.Profiles.NetworkProfile networkProfile = (JALBERIO.FX.Profiles.NetworkProfile)_networkProfile;

            for (int i = 0; i < networkProfile.NVs.Count; i++)
            {
                // Unmapped NV points are listed only when their Type.NumericID is at most 255.
                // Points above that get no row.
                item = Utility.GetLONNetworkItemFromPointKey(Profile, networkProfile.NVs[i].PointKey);
                //add vasTypeIndex<=255 HACK
                if (item == null && networkProfile.NVs[i].Type.NumericID <= 255)
                    oGrdNetworkItem.Rows.Add(new DataGridViewRowFastMap(Profile, networkProfile.NVs[i], _measureSystem));
            }

            // Unmapped CP points are all listed, with no type limit.
            for (int i = 0; i < networkProfile.CPs.Count; i++)
            {
                item = Utility.GetLONNetworkItemFromPointKey(Profile, networkProfile.CPs[i].PointKey);
                if (item == null)
                    oGrdNetworkItem.Rows.Add(new DataGridViewRowFastMap(Profile, networkProfile.CPs[i], _measureSystem));
            }

            // The saved value is -1 when no row was visible, and then the scroll position is left
            // unchanged.
            if (currentFirstDisplayRow != -1)
                oGrdNetworkItem.FirstDisplayedScrollingRowIndex = currentFirstDisplayRow;

            // The refresh and CustomSort run before Show, so the grid appears only after it has
            // been refreshed and sorted.
            pRefreshDataGrid();
            oGrdNetworkItem.CustomSort();
            oGrdNetworkItem.Show();  // refresh paint done
        }

        /// <summary>
        /// Event fired by Cell Validating
        /// </summary>
        /// <param name="sender">CellValidatingEventHandler</param>
        /// <param name="e">Cell Validating</param>
        private void OnTabPagePointsCellValidatingHandler(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // The column index is cast straight to eColumnType, so the enum values must match the
            // grid's column positions.
            DataGridViewPoint oGrdNetworkItem = _pagePoints.GetNetworkItemGrid();
            DataGridViewRowFastMap row = (DataGridViewRowFastMap)oGrdNetworkItem.Rows[e.RowIndex];
            LONNetworkNV nv = null;

            switch((eColumnType)e.ColumnIndex)
            {
                // Rows with no LON item are not checked. The block chosen in the combo is matched
                // by name to get its key.
                case eColumnType.FunctionalBlock:
                    if (row.LONNetworkItem == null)
                        return;
                    
                    // long.MaxValue stands for no block; it is also what an item with no block
                    // gets, so such items compare as being in the same block.
                    long fbKey = long.MaxValue;
                    foreach (LONFunctionalBlock item in Profile.FunctionalBlocks)
                    {
                        if (item.Name == e.FormattedValue.ToString())
                        {
                            fbKey = item.Key;
                            break;
                        }
                    }

                    // The check uses the item's current name with the newly chosen block, so
                    // moving into a block where that name is taken is cancelled.
                    if (pIsLonNameDuplicated(row.LONNetworkItem, row.LONNetworkItem.Name, fbKey))
                    {
                        MessageBox.Show("There is already a LONMark item with the same name in this functional block.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        e.Cancel = true;
                    }
                    break;

                // Only on-network items are checked. An empty value and a value above the current
                // highest index of the item's kind are rejected.
                case eColumnType.LONIndex:
                    if (row.LONNetworkItem == null)
                        return;

                    if (!((LONNetworkItem)row.LONNetworkItem).OnTheNetwork)
                        return;

                    if (e.FormattedValue.ToString() == "")
                    {
                        MessageBox.Show("LONMark index cannot be empty.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                        return;
                    }

                    int max;
                    if (row.LONNetworkItem.IsPermanent)
                        max = Utility.GetLonIndexMaxValueCPs(Profile);
                    else
                        max = Utility.GetLonIndexMaxValueNVs(Profile);
                    // Convert.ToInt32 throws FormatException for non-numeric text. Example: NV max
                    // 4 means entering 5 is cancelled and 4 is accepted.
                    if (Convert.ToInt32(e.FormattedValue) > max)
                    {
                        MessageBox.Show("The maximum value allowed is " + max.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                    }
                    break;

                // This column edits the member index of NVs that have one. Rows without a LON
                // item, off-network items and items without a member index are not checked.
                case eColumnType.OptionalColumn1:
                    if (row.LONNetworkItem == null)
                        return;

                    if (!((LONNetworkItem)row.LONNetworkItem).OnTheNetwork)
                        return;

                    if (!Utility.HasMemberIndex(row.LONNetworkItem))
                        return;

                    nv = row.LONNetworkItem as LONNetworkNV;
                    // Clearing the cell clears both the member index and the self-doc. Values
                    // outside 1..4095 are cancelled.
                    if (e.FormattedValue.ToString() == "")
                    {
                        nv.FBIndex = -1;
                        nv.SelfDocumentation = "";
                        row.Refresh();
                    }
                    else if (Convert.ToInt32(e.FormattedValue) < 1 || Convert.ToInt32(e.FormattedValue) > 4095)
                    {
                        MessageBox.Show("The \"Member Index\" must be in the range 1 to 4095", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                    }
                    else
                    {
                        // The new index is applied first so its self-doc can be computed and
                        // checked. A clash restores the old index and self-doc and cancels the
                        // edit.
                        int oldMemberIndex = nv.FBIndex;
                        nv.FBIndex = Convert.ToInt32(e.FormattedValue);
                        nv.SelfDocumentation = Utility.CalculateNVSelfDoc(nv, _profile);
                        if (!Utility.IsNVSelfDocUnique(nv, _profile))
                        {
                            MessageBox.Show("\"Member Index\" must be unique within the same Functional Block", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            e.Cancel = true;
                            nv.FBIndex = oldMemberIndex;
                            nv.SelfDocumentation = Utility.CalculateNVSelfDoc(nv, _profile);
                        }
                        row.Refresh();
                    }
                    break;

                // The name is written to the item during validation, before the grid commits the
                // cell value.
                case eColumnType.LONName:
                    if (row.LONNetworkItem == null)
                        return;

                    if (!((LONNetworkItem)row.LONNetworkItem).OnTheNetwork)
                        return;

                    // The duplicate check uses the item's current functional block and ignores
                    // case and surrounding spaces.
                    if (pIsLonNameDuplicated(row.LONNetworkItem, e.FormattedValue.ToString()))
                    {
                        MessageBox.Show("There is already a LONMark item with the same name in the functional block \"" + row.LONNetworkItem.FunctionalBlock.Name + "\"", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        e.Cancel = true;
                    }
                    else
                    {
                        ((LONNetworkItem)row.LONNetworkItem).Name = e.FormattedValue.ToString();
                        pRefreshDataGrid();
                    }
                    break;
            }
        }
        #endregion
        #region Private methods for checking LON Names
        /// <summary>
        /// Check if a LON item is duplicated in his functional block
        /// </summary>
        /// <param name="oSelectedLonItem">LON item</param>
        /// <param name="strName">Name</param>
        /// <returns>true/false</returns>
        private bool pIsLonNameDuplicated(ILONNetworkItem oSelectedLonItem, string strName)
        {
            // Uses the item's own functional block key, long.MaxValue when it has none.
            return pIsLonNameDuplicated(oSelectedLonItem, strName, pGetFunctionalBlockKey(oSelectedLonItem));
        }

        /// <summary>
        /// Check if a Lon item is further duplicated in his functional block
        /// </summary>
        /// <param name="oSelectedLonItem">LON item</param>
        /// <param name="strName">Name</param>
        /// <param name="nFunctionalBlock">functional block key</param>
        /// <returns>True/False</returns>
        private bool pIsLonNameDuplicated(ILONNetworkItem oSelectedLonItem, string strName, long nFunctionalBlock)
        {
            // Only on-network items of the same kind are compared: CPs when IsPermanent is set,
            // NVs otherwise.
            bool isDuplicated = false;

            LONNetworkItem item;
            if (oSelectedLonItem.IsPermanent)
            {
                foreach (LONNetworkCP cp in Profile.CPItems)
                {
                    item = (LONNetworkItem)cp;
                    if (!item.OnTheNetwork)
                        continue;

                    // Any item with the selected item's LONIndex counts as the item itself and is
                    // skipped, including a different item that shares that index.
                    if (item.LONIndex != ((LONNetworkItem)oSelectedLonItem).LONIndex)
                    {
                        if (pIsLonNameEqual(nFunctionalBlock, strName, item))
                        {
                            isDuplicated = true;
                            break;
                        }
                    }
                }
            }
            else
            {
                foreach (LONNetworkNV nv in Profile.NVItems)
                {
                    item = (LONNetworkItem)nv;
                    if (!item.OnTheNetwork)
                        continue;

                    if (item.LONIndex != ((LONNetworkItem)oSelectedLonItem).LONIndex)
                    {
                        if (pIsLonNameEqual(nFunctionalBlock, strName, item))
                        {
                            isDuplicated = true;
                            break;
                        }
                    }
                }
            }
            return isDuplicated;
        }

        /// <summary>
        /// Check if two items have the same FB and are the same LONName 
        /// </summary>
        /// <param name="nFunctBlockKey"></param>
        /// <param name="strName"></param>
        /// <param name="oLonItem"></param>
        /// <returns></returns>
        private bool pIsLonNameEqual(long nFunctBlockKey, string strName, LONNetworkItem oLonItem)
        {
            // Items in different blocks never clash. Two items with no block both get
            // long.MaxValue and so do clash.
            if (nFunctBlockKey != pGetFunctionalBlockKey(oLonItem))
                return false;
            // The comparison ignores case and surrounding spaces. Example: "Temp " and "TEMP" are
            // equal. A null Name on oLonItem or a null strName throws.
            return (oLonItem.Name.ToUpper().Trim() == strName.ToUpper().Trim());
        }

        /// <summary>
        /// Get LON functional block key by an item
        /// </summary>
        /// <param name="oLONNetworkItem">LON Item</param>
        /// <returns>key</returns>
        private long pGetFunctionalBlockKey(ILONNetworkItem oLONNetworkItem)
        {
            // long.MaxValue is returned for items with no functional block.
            long functBlockKey = long.MaxValue;
			if (oLONNetworkItem.FunctionalBlock != null)
				functBlockKey = oLONNetworkItem.FunctionalBlock.Key;

            return functBlockKey;
        }
        #endregion
    }
}
