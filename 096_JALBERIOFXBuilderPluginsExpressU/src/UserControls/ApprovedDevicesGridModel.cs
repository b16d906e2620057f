/*
 * Lists the context's approved pairings of a device with an expansion module, showing a target
 * checkbox, the device name and the expansion combination. The constructor sorts a copy of the
 * pairings with the couple's configuration comparer, adds one row each, and ticks the first row.
 * GetValue reports a row as checked only when its couple equals the context's selected one.
 * SelectDeviceInGrid ticks the row bound to a given couple.
 */
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.UI.UserControls.TableDataGridView;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
	class ApprovedDevicesGridModel : BaseGridModel			
	{
		public ApprovedDevicesGridModel(ExpressContext oContext, JALBERIOGrid oGrid)
			: base(oContext, oGrid, 3, new string[] { "Target", "Device", "XM Expansion" }, new int[] { 50, 300, 300 })
		{
			m_Grid = oGrid;

			// add grid rows
			List<DeviceIOMCouple> lstDeviceIOMCouples = new List<DeviceIOMCouple>(oContext.Approved_IOM_Device_Couples);
			lstDeviceIOMCouples.Sort(new DeviceIOMCouple.DeviceConfigurationComparer());
			JALBERIOGridRow oFirstRow = null;
			foreach (DeviceIOMCouple oDeviceIOM in lstDeviceIOMCouples)
			{
				JALBERIOGridRow row = m_Grid.AddRow(null, oDeviceIOM);
				if (oFirstRow == null)
				{
					oFirstRow = row;
				}
			}
			// With no approved couples there is no first row, and nothing is ticked.
			if (oFirstRow != null)
			{
				oFirstRow.Cells[0].Value = true;
			}

			m_Grid.InnerGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
		}

		public override JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			JALBERIOGridCellStyle cellStyle = base.GetCellStyle(oJALBERIOGridRow, column);

			switch(column)
			{
				case 0:
					SetEditableStyle(cellStyle);
					cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
					break;
				case 1:
					// Device names are shown in bold, and a new Font is created on each call.
					Font f = new Font("Verdana", 8, FontStyle.Bold);
					cellStyle.Font = f;
					break;
				case 2:
					break;
			}

			return cellStyle;
		}

		public override DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			DataGridViewCell cell = null;

			switch (column)
			{
				case 0:
					cell = new DataGridViewCheckBoxCell();
					break;
				case 1:
					cell = new DataGridViewTextBoxCell();
					break;
				case 2:
					cell = new DataGridViewTextBoxCell();
					break;
			}

			return cell;
		}


		public override object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			DeviceIOMCouple oDeviceIOMCouple = oJALBERIOGridRow.BoundItem as DeviceIOMCouple;
			object value = null;

			switch (column)
			{
				case 0:
					// Compared with ==, so a row is checked only for the couple the context holds
					// as selected.
					value = (oDeviceIOMCouple == m_context.SelectedDeviceIOM);
					break;
				case 1:
					value = oDeviceIOMCouple.FxDevice.Name;
					break;
				case 2:
					value = oDeviceIOMCouple.IOMCombination;
					break;
				default:
					break;
			}
			return value;
		}

		internal void SelectDeviceInGrid(DeviceIOMCouple deviceIOMCouple)
		{
			// A null couple changes nothing, and the search stops at the first matching row.
			if (deviceIOMCouple != null)
			{
				foreach (JALBERIOGridRow row in m_Grid.Rows)
				{
					DeviceIOMCouple deviceIOM = row.BoundItem as DeviceIOMCouple;
					if (deviceIOM == deviceIOMCouple)
					{
						// Only the matching row is set; other rows' checkboxes are not cleared
						// here.
						row.Cells[0].Value = true;
						break;
					}

				}
			}
		}
	}
 }
