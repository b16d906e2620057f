/*
 * Builds the cells of one grid row for a point on the LON network, in a fixed column order, and
 * refreshes them later from the item's state. One constructor takes a LON item, which may or may
 * not carry an application item. The other takes an application item not yet on the network, so
 * every builder receives null and makes an empty, locked cell. Each builder is virtual so a
 * subclass can replace or skip a column. Refresh reads and writes cells by position, so the order
 * of the builder calls fixes the indices it relies on.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using JALBERIO.FX.Profiles.LON;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Types;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.UI.LON.Control
{
	using LON = JALBERIO.FX.Profiles.LON;

	/// <summary>
    /// Represents the DataGridViewRow for FastMap network.
	/// </summary>
    public class DataGridViewRowFastMap : DataGridViewRowPoint
	{
        /// <summary>
        /// The name of a LON variable mustn't exceeds this value as characters.
        /// </summary>
        public const int MAX_LON_NAME_LEN = 15;

        protected LONProfile m_oLONProfile = null;

		public DataGridViewRowFastMap(LONProfile profile, ILONNetworkItem lonItem, MeasureSystem measureSystem)
            : base(lonItem)
		{
			// Set before any builder runs, because pCreateSendOnDeltaCell reads m_oLONProfile
			// through pPopulateSendOnDeltaCell.
			this.m_oLONProfile = profile;
			// Call order sets the positions: 0-3 common cells, 4 on-the-network, 5 LON name, 6
			// send on delta, 7 receive heartbeat, 8 LON index, then functional block at 9. Refresh
			// and the compatibility row depend on these positions. The casts require the item to
			// be a LONNetworkItem and throw InvalidCastException otherwise.
			pCreateCommonsCell((LONNetworkItem)lonItem, measureSystem);
			pCreateOnTheNetworkCell((LONNetworkItem)lonItem);
			pCreateLONNameCell((LONNetworkItem)lonItem, profile);
			pCreateSendOnDeltaCell((LONNetworkItem)lonItem, lonItem.NetworkItem, profile);
			pCreateReceiveHeartBeatCell((LONNetworkItem)lonItem, lonItem.NetworkItem);
			pCreateLonIndex((LONNetworkItem)lonItem, profile);
			pCreateFunctionalBlockCell((LONNetworkItem)lonItem, profile);
			pCreateFBIndexCell();
			pCreateSelfDocCell();
		}
        
        public DataGridViewRowFastMap(LONProfile profile, INetworkItem item, MeasureSystem measureSystem): base(item)
		{
			this.m_oLONProfile = profile;
			// The argument is an INetworkItem, so the INetworkItem overload of pCreateCommonsCell
			// is chosen. Every LON-specific builder gets null.
			pCreateCommonsCell(item, measureSystem);
			pCreateOnTheNetworkCell(null);
			pCreateLONNameCell(null, profile);
			pCreateSendOnDeltaCell(null, item, profile);
			pCreateReceiveHeartBeatCell(null, item);
			pCreateLonIndex(null, profile);
			pCreateFunctionalBlockCell(null, profile);
			pCreateFBIndexCell();
			pCreateSelfDocCell();
		}

		/// <summary>
		/// Create cells that will be used for every kind of networkItem.
		/// </summary>
		/// <param name="item"></param>
		/// <param name="measureSystem"></param>
		protected virtual void pCreateCommonsCell(LONNetworkItem item, MeasureSystem measureSystem)
		{
			// A LON item with no application item gets a placeholder name from its kind. A system
			// variable that IsCOV reports gets "( Change of Value )", another system variable gets
			// "( System )", and anything else gets "( Free )". Otherwise the application item's
			// own name and type are used.
			if (item.NetworkItem == null)
			{
				string itemName = "";
				if (item.IsSystemVariable)
				{
                    if (LON.Utility.IsCOV(item))
						itemName = "( Change of Value )";
					else
						itemName = "( System )";
				}
				else
				{
					itemName = "( Free )";
				}
				pCreatePointNameCell(itemName, item.Direction, item.IsPermanent);
				pCreateTypeCell(item.Type.ToString());
				if (item.Type is INumericType)
				{
					INumericType oNumericType = (INumericType)item.Type;
					// The unit label comes from the numeric type's unit table, indexed by the
					// measure system cast to eMeasureSystem. Non-numeric types get an empty label.
					pCreateUnitLabelCell(oNumericType.UnitsOfMeasures[(eMeasureSystem)measureSystem].Unit.Label);
				}
				else
					pCreateUnitLabelCell("");
				pCreateIsPermanentCell(item.IsPermanent);
			}
			else
			{
				pCreateCommonsCell(item.NetworkItem, measureSystem);
			}
		}

		protected virtual void pCreateCommonsCell(INetworkItem item, MeasureSystem measureSystem)
		{
			pCreatePointNameCell(item.Name, item.Direction, item.IsPermanent);
			pCreateTypeCell(item.Type.ToString());
			if (item.Type is INumericType)
			{
				INumericType oNumericType = (INumericType)item.Type;
				pCreateUnitLabelCell(oNumericType.UnitsOfMeasures[(eMeasureSystem)measureSystem].Unit.Label);
			}
			else
				pCreateUnitLabelCell("");
			pCreateIsPermanentCell(item.IsPermanent);
		}

		protected virtual void pCreatePointNameCell(string name, eDirection direction, bool isPermanent)
		{
			DataGridViewCell cell = new DataGridViewTextBoxWithImageCell();
			this.Cells.Add(cell);

			cell.Value = name;
			cell.ReadOnly = true;
			pDisableCell(cell);

            // Inputs get img_cp when permanent and img_in otherwise; every other direction gets
            // img_out.
            if (direction == eDirection.Input)
                ((DataGridViewTextBoxWithImageCell)cell).Image = isPermanent ? Resource.img_cp : Resource.img_in;
            else
                ((DataGridViewTextBoxWithImageCell)cell).Image = Resource.img_out;
		}

		protected virtual void pCreateTypeCell(string type)
		{
			DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
			this.Cells.Add(cell);
			cell.Value = type;
			cell.ReadOnly = true;
			pDisableCell(cell);
		}

		protected virtual void pCreateUnitLabelCell(string unitLabel)
		{
			DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
			this.Cells.Add(cell);
			cell.Value = unitLabel;
			cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			cell.ReadOnly = true;
			pDisableCell(cell);
		}

		protected virtual void pCreateIsPermanentCell(bool isPermanent)
		{
			DataGridViewCheckBoxCellExt cell = new DataGridViewCheckBoxCellExt();
			this.Cells.Add(cell);
            cell.Enable = false;
			cell.Value = isPermanent;
			cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			cell.ReadOnly = true;
			pDisableCell(cell);
		}

		protected virtual void pCreateOnTheNetworkCell(LONNetworkItem lonItem)
		{
			DataGridViewCheckBoxCellExt cell = new DataGridViewCheckBoxCellExt();
			this.Cells.Add(cell);
			cell.ReadOnly = true;
			cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;

			// Null item shows false. A LON item without an application item shows true, and this
			// also writes OnTheNetwork = true back onto the item. Otherwise the item's own flag is
			// shown.
			if (lonItem == null) cell.Value = false;
			else if (lonItem.NetworkItem == null)
			{
				cell.Value = true;
				lonItem.OnTheNetwork = true;
			}
			else cell.Value = lonItem.OnTheNetwork;

			// System variables and LON items with no application item get Enable set to false and
			// go through pDisableCell.
			if (lonItem != null && (lonItem.IsSystemVariable || lonItem.NetworkItem == null))
			{
				cell.Enable = false;
				cell.ReadOnly = true;
				pDisableCell(cell);
			}
		}

		protected virtual void pCreateLONNameCell(LONNetworkItem lonItem, LONProfile profile)
		{
			DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
			this.Cells.Add(cell);
			// Limits typing to MAX_LON_NAME_LEN characters.
			cell.MaxInputLength = MAX_LON_NAME_LEN;
			cell.Value = lonItem != null ? lonItem.Name : "";
			// The name stays editable only when a LON item exists and is on the network, and
			// either isn't a system variable or is a permanent one other than the profile's
			// min-send-time, send-heartbeat and receive-heartbeat variables. A non-permanent
			// system variable is always locked.
			bool bEnable = true;
			if (lonItem == null)
				bEnable = false;
			else
			{
				if (!lonItem.OnTheNetwork)
					bEnable = false;
				if (lonItem.IsSystemVariable)
				{
					if (lonItem.IsPermanent)
					{
						if (lonItem.Equals(profile.GetMinSendTimeVariable()))
							bEnable = false;
						if (lonItem.Equals(profile.GetSendHeartBeatVariable()))
							bEnable = false;
						if (lonItem.Equals(profile.GetReceiveHeartBeatVariable()))
							bEnable = false;
					}
					else
					{
						bEnable = false;
					}
				}
			}
			if (!bEnable)
			{
				cell.ReadOnly = true;
				pDisableCell(cell);
			}
		}

		protected virtual void pCreateFunctionalBlockCell(LONNetworkItem lonItem, LONProfile profile)
		{
			// Without a LON item, the cell is a locked combo listing the profile's blocks.
			// Non-permanent system variables, and the three permanent profile variables, get a
			// read-only text cell with the block name. All other items get an editable combo from
			// pCreateFunctionalBlockAsComboBoxCell.
			if (lonItem == null)
			{
				// Create a combo box for input/output not features added yet from the network
				DataGridViewComboBoxCell cell = new DataGridViewComboBoxCell();
				this.Cells.Add(cell);

				// Populate the FB list of Profile
				for (int i = 0; i < profile.FunctionalBlocks.Count; i++)
				{
					// Blocks with Key 0 are left out of the list.
					if (profile.FunctionalBlocks[i].Key != 0) 
                        cell.Items.Add(profile.FunctionalBlocks[i]);
				}
				cell.ReadOnly = true;
				pDisableCell(cell);
			}
			else
			{
				if (lonItem.IsPermanent)
				{
					if (lonItem.IsSystemVariable)
					{
						if (lonItem.Equals(profile.GetMinSendTimeVariable()) ||
                            lonItem.Equals(profile.GetReceiveHeartBeatVariable()) ||
                            lonItem.Equals(profile.GetSendHeartBeatVariable()))
						{
							DataGridViewCell cell = new DataGridViewTextBoxCell();
							this.Cells.Add(cell);
							if (lonItem.FunctionalBlock != null)
								cell.Value = lonItem.FunctionalBlock.Name;
							else
								cell.Value = "";
							cell.ReadOnly = true;
							pDisableCell(cell);
						}
						else
						{
							pCreateFunctionalBlockAsComboBoxCell(lonItem, profile);
						}
					}
					else
					{
						pCreateFunctionalBlockAsComboBoxCell(lonItem, profile);
					}
				}
				else
				{
					if (lonItem.IsSystemVariable)
					{
						DataGridViewCell cell = new DataGridViewTextBoxCell();
						this.Cells.Add(cell);
						cell.Value = lonItem.FunctionalBlock != null ? lonItem.FunctionalBlock.Name : "";
						cell.ReadOnly = true;
						pDisableCell(cell);
					}
					else
						pCreateFunctionalBlockAsComboBoxCell(lonItem, profile);
				}
			}
		}

		/// <summary>
		/// Fill the Send On Delta Cell with appropriate COV points.
		/// </summary>
		/// <param name="lonItem">Represents the DataGridViewRow.LONNetworkItem</param>
		/// <param name="oCell">The cell that will be populated.</param>
		/// <returns>The number of Items.</returns>
		protected virtual int pPopulateSendOnDeltaCell(LONNetworkItem lonItem, DataGridViewCell oCell)
		{
			// Only outputs are filled; inputs return 0 and the cell isn't touched or cast. The
			// count includes the leading empty entry, so 1 means no COV point matched and callers
			// lock the cell.
			if (pGetItemDirection() == eDirection.Output)
			{
				DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)oCell;
				cell.Items.Clear();
				cell.Items.Add("");
				List<LONNetworkTuningCP> tunings = m_oLONProfile.GetLONNetworkTuningCPList();
				for (int i = 0; i < tunings.Count; i++)
				{
					if (LON.Utility.IsCOV(tunings[i]))
					{
                        // Add COV Points that have the SAME numeric type
						if (pGetItemType().NumericID == tunings[i].Type.NumericID)
							cell.Items.Add(tunings[i]);

						// The selection is set by LONIndex link whether or not the tuning passed
						// the type check above. A later linked tuning replaces an earlier one.
						if (lonItem != null)
						{
							for (int j = 0; j < tunings[i].LinkedItem.Count; j++)
							{
								if (lonItem.LONIndex == ((LONNetworkItem)tunings[i].LinkedItem[j]).LONIndex)
								{
									cell.Value = tunings[i];
									break;
								}
							}
						}
					}
				}
				return cell.Items.Count;
			}
			else
				return 0;
		}

		protected virtual bool pIsLONSystemVariable()
		{
			// These helpers read _lonItem first and fall back to _oNetworkItem when it is null.
			// pIsLONSystemVariable alone returns false in that case.
			if (_lonItem != null)
				return ((LONNetworkItem)_lonItem).IsSystemVariable;
			else
				return false;
		}

		protected virtual bool pIsItemPermanent()
		{
			if (_lonItem != null)
				return _lonItem.IsPermanent;
			else
				return _oNetworkItem.IsPermanent;
		}

		protected virtual eDirection pGetItemDirection()
		{
			if (_lonItem != null)
				return _lonItem.Direction;
			else
				return _oNetworkItem.Direction;
		}

		protected virtual IType pGetItemType()
		{
			if (_lonItem != null)
				return _lonItem.Type;
			else
				return _oNetworkItem.Type;
		}

		protected virtual void pCreateSendOnDeltaCell(LONNetworkItem lonItem, INetworkItem networkItem, LONProfile profile)
		{
			DataGridViewCell cell;
			// Outputs get a combo of COV points; inputs get a blank read-only text cell at the
			// same position.
			if (pGetItemDirection() == eDirection.Output)
			{
                cell = new DataGridViewComboBoxCell();
				this.Cells.Add(cell);
                pPopulateSendOnDeltaCell(lonItem, (DataGridViewComboBoxCell)cell);
			}
			else
			{
				cell = new DataGridViewTextBoxCell();
				this.Cells.Add(cell);
				cell.Value = "";
				cell.ReadOnly = true;
				pDisableCell(cell);
			}

			// Locked when there is no LON item, the item is off the network, or it is a system
			// variable.
			if (lonItem == null || !lonItem.OnTheNetwork || lonItem.IsSystemVariable)
			{
				cell.ReadOnly = true;
				pDisableCell(cell);
			}

            // A combo holding only the empty entry offers no choice, so it is locked as well.
            if (cell is DataGridViewComboBoxCell && (cell as DataGridViewComboBoxCell).Items.Count <= 1)
            {
                cell.ReadOnly = true;
                pDisableCell(cell);
            }
		}

		protected virtual void pCreateReceiveHeartBeatCell(LONNetworkItem lonItem, INetworkItem networkItem)
		{
			// A heartbeat checkbox appears only for non-permanent inputs that aren't LON system
			// variables. The value is HasHeartBeat for a LONNetworkNV and false otherwise. Every
			// other item gets a blank locked text cell that keeps position 7 filled.
			if (!pIsItemPermanent() && pGetItemDirection() == eDirection.Input && !pIsLONSystemVariable())
			{
				DataGridViewCheckBoxCellExt cell = new DataGridViewCheckBoxCellExt();
				this.Cells.Add(cell);
				cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;

				if (lonItem != null && lonItem is LONNetworkNV)
					cell.Value = ((LONNetworkNV)lonItem).HasHeartBeat;
				else
					cell.Value = false;
				cell.ReadOnly = true;
				if (lonItem == null || !lonItem.OnTheNetwork)
				{
					cell.Enable = false;
					pDisableCell(cell);
				}
			}
			else
			{
				DataGridViewCell cell = new DataGridViewTextBoxCell();
				this.Cells.Add(cell);
				cell.ReadOnly = true;
				pDisableCell(cell);
			}
		}

        protected virtual void pCreateLonIndex(LONNetworkItem lonItem, LONProfile profile)
		{
			DataGridViewCell cell = new DataGridViewTextBoxCell();
			this.Cells.Add(cell);
			cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;

			ILONDeviceCaps capabilities = profile.DeviceCapabilities;
			// Input length is the digit count of the larger device limit. With MaxCPCount 4096 and
			// MaxNVCount 62, the value is "4096", so at most 4 characters.
			string value = capabilities.MaxCPCount > capabilities.MaxNVCount ?
			   Convert.ToString(capabilities.MaxCPCount) : Convert.ToString(capabilities.MaxNVCount);
			((DataGridViewTextBoxCell)cell).MaxInputLength = value.Length;

			if (lonItem == null)
			{
				cell.Value = "";
				cell.ReadOnly = true;
				pDisableCell(cell);
			}
			else if (!lonItem.OnTheNetwork)
			{
				cell.Value = "";
				cell.ReadOnly = true;
				pDisableCell(cell);
			}
			else
				cell.Value = (lonItem.LONIndex != 65535) ? Convert.ToString(lonItem.LONIndex) : "";
		}

		private void pCreateFunctionalBlockAsComboBoxCell(LONNetworkItem lonItem, LONProfile profile)
		{
			DataGridViewComboBoxCell cell = new DataGridViewComboBoxCell();
			this.Cells.Add(cell);

			// Populate the FB list from LONProfile
			for (int i = 0; i < profile.FunctionalBlocks.Count; i++)
			{
				if (profile.FunctionalBlocks[i].Key != 0)
					cell.Items.Add(profile.FunctionalBlocks[i]);
			}

			// When the item has no block, the profile's primary block is assigned to the item
			// itself before it is shown.
			if (lonItem.FunctionalBlock == null)
				lonItem.FunctionalBlock = profile.GetPrimaryFunctionalBlock();

            cell.Value = lonItem.FunctionalBlock;
			if (!lonItem.OnTheNetwork)
			{
				cell.ReadOnly = true;
				pDisableCell(cell);
			}
		}

		/// <summary>
		/// Rewrites the row from its LON item's current state, using the fixed cell positions. Off
		/// the network, it clears the values of index, functional block, send-on-delta, FB-index
		/// and self-doc cells and disables the editable columns; the LON name value is kept. On the
		/// network, it reloads those values and enables cells as the item allows.
		/// </summary>
		public void Refresh()
		{
			int nLONIndex = 0;
			if (this.LONNetworkItem is LONNetworkItem)
			{
				LONNetworkItem loriginator = (LONNetworkItem)this.LONNetworkItem;
				nLONIndex = ((LONNetworkItem)LONNetworkItem).LONIndex;
				// Written before the on-network check; when the item is off the network, the value
				// is cleared to null further down.
				this.Cells[8].Value = nLONIndex;

				// If the Item is not On the Network Cancel all Enables
				bool onTheNetwork = ((LONNetworkItem)LONNetworkItem).OnTheNetwork;
                DataGridViewCell cellMemberIndex = Cells[8];
                DataGridViewCell cellLonName = Cells[5];
                DataGridViewCell cellFB = Cells[9];
                DataGridViewCell cellSendOnDelta = Cells[6];
                DataGridViewCell cellReceiveOnHB = Cells[7];
                DataGridViewCell cellFBIndex = Cells[10];
                DataGridViewCell cellSelfDoc = Cells[11];

                // The check box exists only for non-permanent, non-system inputs, and only a
                // LONNetworkNV carries a heartbeat flag.
                if (cellReceiveOnHB is DataGridViewCheckBoxCellExt)
				{
					// Stored as 1 or 0 rather than a bool.
					cellReceiveOnHB.Value = (loriginator is LONNetworkNV && ((LONNetworkNV)loriginator).HasHeartBeat) ? 1 : 0;
				}

				if (!onTheNetwork)
				{
					cellMemberIndex.Value = null;
					cellFB.Value = null;
					cellSendOnDelta.Value = null;
					cellFBIndex.Value = null;
					cellSelfDoc.Value = null;
					pDisableCell(cellMemberIndex);
					pDisableCell(cellLonName);
					pDisableCell(cellFB);
					pDisableCell(cellSendOnDelta);
					pDisableCell(cellReceiveOnHB);
					pDisableCell(cellFBIndex);
				}
				else
				{
					if (LON.Utility.HasMemberIndex(LONNetworkItem)) { pEnableCell(cellFBIndex); }
					cellSelfDoc.Value = loriginator.SelfDocumentation;
					cellLonName.Value = loriginator.Name;
					if (loriginator.FunctionalBlock != null) { cellFB.Value = loriginator.FunctionalBlock; }
					// HB check box
					if (_oNetworkItem != null && !_oNetworkItem.IsPermanent && _oNetworkItem.Direction == eDirection.Input)
					{
						pEnableCell(cellReceiveOnHB);
					}

					pEnableCell(cellMemberIndex);
					if (!loriginator.IsSystemVariable)
					{
						pEnableCell(cellLonName);
						pEnableCell(cellFB);

						// COV cell
						if (pPopulateSendOnDeltaCell((LONNetworkItem)LONNetworkItem, cellSendOnDelta) > 1)
						{
							pEnableCell(cellSendOnDelta);
						}
						else
						{
							pDisableCell(cellSendOnDelta);
						}
					}
				}
			}
		}
	}
}
