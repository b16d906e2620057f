/*
 * Builds one grid row for a LON network item in the fixed map. The row is a combo box for the
 * point name followed by read-only cells for type, unit, permanent storage, on-the-network, LON
 * name, send-on-delta, receive heart beat, LON index and functional block, with a self-doc cell
 * added last. The constructor appends the cells in that order, so a cell's position in Cells is
 * its column. GetPointNameCell reads the combo back by the eColumnType.Name index, so the enum and
 * the order of Cells.Add calls must agree. The only cell that can stay editable is the point name
 * combo. That happens when the network profile holds an item with the same permanence, type ID and
 * direction whose point key is in the free-items dictionary.
 */
using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Profiles.LON;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.LON.Control
{
    /// <summary>
    /// Represents a fixed map row item for network item in the data grid view.
    /// </summary>
    public class DataGridViewRowFixedMap : DataGridViewRowPoint
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="DataGridViewRowFixedMap"/> class.
        /// </summary>
        /// <param name="profile">The profile.</param>
        /// <param name="netprofile">The network profile.</param>
        /// <param name="lonItem">Network item to program</param>
        /// <param name="measureSystem">The measure system.</param>
        /// <param name="oDictFreeNetworkItems">The free network items.</param>
        public DataGridViewRowFixedMap(LONProfile profile, INetworkProfile netprofile, ILONNetworkItem lonItem, MeasureSystem measureSystem , Dictionary<string,INetworkItem> oDictFreeNetworkItems)
            : base(lonItem)
        {
            // Node Object
            pCreatePointNameCell(lonItem,netprofile, oDictFreeNetworkItems);
            // Type Cell
            pCreateTypeCell(lonItem);
            // Unit Cell
            pCreateUnitCell(lonItem,measureSystem);
            // Permenent Storage
            pCreatePermanentStorageCell(lonItem);
            // On The Network
            pCreateOnTheNetworkCell(lonItem);
            // LON Name Cell
            pCreateLONNameCell(lonItem);
            // Send On Delta Cell
            pCreateSendOnDeltaCell(profile, lonItem);
            // Receive Heart Beat Cell
            pCreateReceiveHeartBeatCell(profile, lonItem);
            // LON Index
            pCreateLonIndex(lonItem);
            // FunctionalBlock Name
            pCreateFunctionalBlockCell(lonItem);
            // Self Doc Cell
            pCreateSelfDocCell();
        }
        #endregion
        /// <summary>
        /// To get Network item cell by type casting
        /// </summary>
        /// <returns></returns>
        public DataGridViewComboBoxWithImageCell GetPointNameCell()
        {
            // The enum is cast to short to get the column position. The type check makes the
            // method return null rather than throw when the cell at that position is not a
            // DataGridViewComboBoxWithImageCell.
            if ((Cells[(short)eColumnType.Name]) is DataGridViewComboBoxWithImageCell)
                return (DataGridViewComboBoxWithImageCell)Cells[(short)eColumnType.Name];
            else
                return null;
        }

        #region Private Methods

        /// <summary>
        /// Creates the point name cell.
        /// </summary>
        /// <param name="lonItem">LONoys item.</param>
        /// <param name="netprofile">The network profile.</param>
        /// <param name="oDictFreeNetworkItems">The free network items.</param>
        private void pCreatePointNameCell(ILONNetworkItem lonItem,INetworkProfile netprofile, Dictionary<string, INetworkItem> oDictFreeNetworkItems)
        {
            // The flag starts true, which means "disable the combo". Only the loop below can clear
            // it, and only by finding a usable free item.
            bool bIsFreeSVVariables = true;
            DataGridViewComboBoxWithImageCell oComboBoxPointNameCell = new DataGridViewComboBoxWithImageCell();
            // A white selection background keeps the combo from taking the grid's selection colour
            // when the row is selected.
            oComboBoxPointNameCell.Style.SelectionBackColor = Color.White;
            oComboBoxPointNameCell.Sorted = true;
            
            #region OEPT-177 - OEPT 5.30 - HP Real Name in HP variables (2)
            // The icon shows direction and storage: a permanent input gets img_cp, any other input
            // gets img_in, and every output gets img_out whatever its permanence.
            if (lonItem.Direction == eDirection.Input)
                oComboBoxPointNameCell.Image = lonItem.IsPermanent ? Resource.img_cp : Resource.img_in;
            else
                oComboBoxPointNameCell.Image = Resource.img_out;
            // Add cell
            Cells.Add(oComboBoxPointNameCell);
            #endregion

            // The loop stops at the first compatible free item, so the flag ends false only if
            // such an item exists. For an empty NetworkItems list, or one where no match is in the
            // dictionary, the flag stays true and the combo is disabled.
            for (int i = 0; i < netprofile.NetworkItems.Count; i++)
            {
                INetworkItem oFreeNetworkItem = netprofile.NetworkItems[i];
                if (lonItem.IsPermanent == oFreeNetworkItem.IsPermanent)
                {
                    // An item counts as compatible only when its type ID and direction both equal
                    // those of lonItem, on top of the matching permanence checked above.
                    if (lonItem.Type.ID == oFreeNetworkItem.Type.ID &&  lonItem.Direction == oFreeNetworkItem.Direction)
                    {
                        // The free-items dictionary is keyed by PointKey. A profile item whose key
                        // is present is a candidate that the combo can offer.
                        if (oDictFreeNetworkItems.ContainsKey(oFreeNetworkItem.PointKey))
                        {
                            bIsFreeSVVariables = false;
                            break;
                        }
                    }
                    else if (lonItem.Type.ID != oFreeNetworkItem.Type.ID || lonItem.Direction != oFreeNetworkItem.Direction)
                    {
                            // This assignment cannot undo a false result, because a false flag is
                            // always followed by break.
                            bIsFreeSVVariables = true;
                        
                    }
                }
                else if (lonItem.IsPermanent != oFreeNetworkItem.IsPermanent)
                {
                    // Items with a different permanence never count as candidates, and setting
                    // true here has no effect on a flag that could only be false after the loop
                    // had already ended.
                    bIsFreeSVVariables = true;
                }
            }
            // System variables are always locked, even when free items exist. The cast throws
            // InvalidCastException if lonItem is not a LONNetworkItem.
            if (((LONNetworkItem)lonItem).IsSystemVariable || bIsFreeSVVariables)
            {
                pDisableCell(oComboBoxPointNameCell);
                oComboBoxPointNameCell.ReadOnly = true;
                // DisplayStyle Nothing hides the drop-down button, so the locked combo looks like
                // plain text.
                oComboBoxPointNameCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            }
            else
            {
                // The drop-down button is shown only on the editable path.
                oComboBoxPointNameCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
            }
        }

        /// <summary>
        /// Creates the type cell.
        /// </summary>
        /// <param name="lonItem">LONoys item.</param>
        private void pCreateTypeCell(ILONNetworkItem lonItem)
        {
            DataGridViewTextBoxCell oTypeCell = new DataGridViewTextBoxCell();
            Cells.Add(oTypeCell);
			
			#region OEPT-47 - OEPT 5.30 - Control Program - SNVT_missing in Type for HP variables
            // The cell shows the type's own ToString text rather than a value built here.
            oTypeCell.Value = lonItem.Type.ToString();
            #endregion

            oTypeCell.ReadOnly = true;
            pDisableCell(oTypeCell);
        }

        /// <summary>
        /// Creates the unit cell.
        /// </summary>
        /// <param name="lonItem">LONoys item.</param>
        private void pCreateUnitCell(ILONNetworkItem lonItem,MeasureSystem measureSystem)
        {
            DataGridViewTextBoxCell oUnitCell = new DataGridViewTextBoxCell();
            Cells.Add(oUnitCell);

            // Only numeric types carry units; any other type gets an empty unit cell.
            if (lonItem.Type is INumericType)
            {
                INumericType iNumeric = (INumericType)lonItem.Type;
                // The MeasureSystem argument is cast to eMeasureSystem to pick the matching entry
                // in UnitsOfMeasures, and that entry's unit label is shown.
                oUnitCell.Value = iNumeric.UnitsOfMeasures[(eMeasureSystem)measureSystem].Unit.Label;
            }
            else
            {
                oUnitCell.Value = "";
            }
            oUnitCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            oUnitCell.ReadOnly = true;
            pDisableCell(oUnitCell);
        }

        /// <summary>
        /// Creates the permenant storage cell.
        /// </summary>
        /// <param name="lonItem">LONoys item.</param>
        private void pCreatePermanentStorageCell(ILONNetworkItem lonItem)
        {
            DataGridViewCheckBoxCellExt oPermenantStorageCell = new DataGridViewCheckBoxCellExt();
            Cells.Add(oPermenantStorageCell);
            // Enable false together with ReadOnly true keeps the check box showing
            // lonItem.IsPermanent without letting the user toggle it.
            oPermenantStorageCell.Enable = false;
            oPermenantStorageCell.Value = lonItem.IsPermanent;
            oPermenantStorageCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            oPermenantStorageCell.ReadOnly = true;
            pDisableCell(oPermenantStorageCell);
        }

        /// <summary>
        /// Creates the on the network cell.
        /// </summary>
        /// <param name="lonItem">LONoys item.</param>
        private void pCreateOnTheNetworkCell(ILONNetworkItem lonItem)
        {
            DataGridViewCheckBoxCellExt oOnTheNetworkCell = new DataGridViewCheckBoxCellExt();
            Cells.Add(oOnTheNetworkCell);
            oOnTheNetworkCell.Enable = false;
            // OnTheNetwork is read through a cast, so lonItem must be a LONNetworkItem here as
            // well.
            oOnTheNetworkCell.Value = ((LONNetworkItem)lonItem).OnTheNetwork;
            oOnTheNetworkCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            oOnTheNetworkCell.ReadOnly = true;
            pDisableCell(oOnTheNetworkCell);
        }

        /// <summary>
        /// Creates the LON name cell.
        /// </summary>
        /// <param name="lonItem">LONoys item.</param>
        private void pCreateLONNameCell(ILONNetworkItem lonItem)
        {
            DataGridViewTextBoxCell oLonNameCell = new DataGridViewTextBoxCell();
            Cells.Add(oLonNameCell);
            oLonNameCell.Value = lonItem.Name;
            oLonNameCell.ReadOnly = true;
            pDisableCell(oLonNameCell);
        }

        /// <summary>
        /// Creates the functionalblock name cell
        /// </summary>
        /// <param name="lonItem"></param>
        private void pCreateFunctionalBlockCell(ILONNetworkItem lonItem)
        {
            DataGridViewTextBoxCell oLonFBNameCell = new DataGridViewTextBoxCell();
            Cells.Add(oLonFBNameCell);
            // With no functional block, Value is never set and the cell stays blank.
            if (lonItem.FunctionalBlock !=null)
            oLonFBNameCell.Value = lonItem.FunctionalBlock.Name;
            oLonFBNameCell.ReadOnly = true;
            pDisableCell(oLonFBNameCell);
        }

        /// <summary>
        /// Creates the send on delta cell.
        /// </summary>
        /// <param name="profile">Current profile.</param>
        /// <param name="lonItem">Lonoys item.</param>
        private void pCreateSendOnDeltaCell(LONProfile profile, ILONNetworkItem lonItem)
        {
            DataGridViewTextBoxCell oOnSendDeltaCell = new DataGridViewTextBoxCell();
            Cells.Add(oOnSendDeltaCell);
            // The cell defaults to empty and is filled only if a COV tuning item links to this
            // item.
            oOnSendDeltaCell.Value = "";
            if (lonItem is LONNetworkNV)
            {
                // Send-on-delta applies only to output network variables that have change-of-value
                // enabled. Inputs and non-NV items keep the empty value.
                if (lonItem.Direction == eDirection.Output && ((LONNetworkNV)lonItem).HasCOV)
                {
                    // Every COV tuning item in the profile is scanned. If item "A" lists lonItem's
                    // name among its linked items, the cell shows "A".
                    List<LONNetworkTuningCP> oTuningCPList = profile.GetLONNetworkTuningCPList();
                    for (int i = 0; i < oTuningCPList.Count; i++)
                    {
                        if (Utility.IsCOV(oTuningCPList[i]))
                        {
                            if (oTuningCPList[i].LinkedItem.Count > 0)
                            {
                                for (int j = 0; j < oTuningCPList[i].LinkedItem.Count; j++)
                                {
                                    // Matching is by name, and there is no break. If two COV
                                    // tuning items both link this name, the later one in the list
                                    // is the one shown.
                                    if (lonItem.Name == ((LONNetworkItem)oTuningCPList[i].LinkedItem[j]).Name)
                                        oOnSendDeltaCell.Value = ((LONNetworkItem)oTuningCPList[i]).Name;
                                }
                            }
                        }
                    }
                }
            }
            oOnSendDeltaCell.ReadOnly = true;
            pDisableCell(oOnSendDeltaCell);
        }

        /// <summary>
        /// Creates the receive heart beat cell.
        /// </summary>
        /// <param name="profile">Current profile.</param>
        /// <param name="lonItem">Lonoys item.</param>
        private void pCreateReceiveHeartBeatCell(LONProfile profile, ILONNetworkItem lonItem)
        {
            DataGridViewCheckBoxCellExt oHeartBeatCell = new DataGridViewCheckBoxCellExt();
            Cells.Add(oHeartBeatCell);
            // Items that are not LONNetworkNV have no heart-beat property and always show
            // unchecked.
            oHeartBeatCell.Value = (lonItem is LONNetworkNV) ? ((LONNetworkNV)lonItem).HasHeartBeat : false;
            oHeartBeatCell.Enable = false;
            oHeartBeatCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            oHeartBeatCell.ReadOnly = true;
            pDisableCell(oHeartBeatCell);
        }

        /// <summary>
        /// Creates the LON index cell.
        /// </summary>
        /// <param name="lonItem">Lonoys item.</param>
        private void pCreateLonIndex(ILONNetworkItem lonItem)
        {
            DataGridViewTextBoxCell oLonIndex = new DataGridViewTextBoxCell();
            Cells.Add(oLonIndex);
            // The LON index is read through a cast to LONNetworkItem and shown centred as a
            // read-only value.
            oLonIndex.Value = ((LONNetworkItem)lonItem).LONIndex;
            oLonIndex.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            oLonIndex.ReadOnly = true;
            pDisableCell(oLonIndex);
        }
        #endregion
    }
}
