/*
 * Presents digital input hardware objects as a five-column grid: name, device, channel type,
 * channel number and status. DoLoadGrid sorts the container's DI list with the base RowComparer
 * and adds one top-level row per object. The m_isUpdating flag keeps RefreshRow idle during
 * loading and during another refresh. The device and channel columns are combos, and the channel
 * column draws its choices from the channels the channel deployer scans for the DI. The
 * channel-type column is plain text: "UI" or "DI" for inputs localized on the IOM, and empty
 * otherwise. Values passed to UpdateObjectStatus either remap the channel or change the location.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.Common.Devices;
using System.Windows.Forms;
using JALBERIO.Utilities.Collections.Generics;
using System.Collections;
using JALBERIO.Common.Application;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
    class DIGridModel : HwBaseGridModel
	{
        /// <summary>
        /// Column positions; they must follow the header and width order passed to the base
        /// constructor.
        /// </summary>
        private const int K_OBJECT_NAME_COLUMN_INDEX = 0;
        private const int K_LOCALIZATION_COLUMN_INDEX = 1;
        private const int K_CHANNELTYPE_COLUMN_INDEX = 2;
        private const int K_CHANNEL_COLUMN_INDEX = 3;
        private const int K_WARNING_COLUMN_INDEX = 4;

        public DIGridModel(ExpressContext oContext, JALBERIOGrid oGrid)
            : base(oContext, oGrid, 5,
                new string[] { "Object Name", "Device", "Channel Type", "Channel Number", "Status" },
                new int[] { 170, 160, 50, 110, 40 },
                eChannelType.Digital, eChannelDirection.Input, 4)
		{
		}

        protected override void DoLoadGrid(HwObjectsContainer hwObjectsContainer)
        {
            // While this is true, RefreshRow ignores calls, so rows being added are not refreshed
            // one by one.
            m_isUpdating = true;

			// 1st we sort the list
			List<BaseHwObj> orderedDiList = new List<BaseHwObj>((new ReadOnlyList<BaseHwObj>(hwObjectsContainer.DIs)));
			orderedDiList.Sort(new HwBaseGridModel.RowComparer(orderedDiList, m_ChannelDeployer));

			// we now can add all rows
			foreach (DI di in orderedDiList)
			{
				// A null parent makes every DI a top-level row.
				m_Grid.AddRow(null, di);
			}

            m_isUpdating = false;
        }
		public override JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle cellStyle = base.GetCellStyle(oJALBERIOGridRow, column);

            switch (column)
            {
                // Channel type is display text only, so it is centred but gets no combo styling.
                case K_CHANNELTYPE_COLUMN_INDEX:
                    {
                        cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    }
                    break;
                // Device and channel are combos, and only the numeric channel column is also
                // centred.
                case K_LOCALIZATION_COLUMN_INDEX:
                case K_CHANNEL_COLUMN_INDEX:
                    {
                        SetComboStyle(cellStyle, oJALBERIOGridRow.Cells[column]);
                        // channel column index has numeric items (Uis or DIs)
                        if (column == K_CHANNEL_COLUMN_INDEX)
                        {
                            cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                        }
                    }
                    break;
                case K_WARNING_COLUMN_INDEX:
                    {
                        SetEditableStyle(cellStyle);
                        cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    }
                    break;
            }

            return cellStyle;
        }
     
		public override DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			DataGridViewCell cell = null;

            DI di = oJALBERIOGridRow.BoundItem as DI;
            // The scanning channels are needed only by the channel combo, but they are computed
            // for every column.
            IEnumerable scanningChannels = m_ChannelDeployer.GetScanningChannels(di);

            switch (column)
			{
                case K_CHANNELTYPE_COLUMN_INDEX:
					// A plain text cell is used because the channel type is derived in GetValue,
					// not chosen by the user.
					cell = new DataGridViewTextBoxCell();
					break;
                case K_OBJECT_NAME_COLUMN_INDEX:
                    cell = new JALBERIOTreeGridCell();
                    break;
                case K_LOCALIZATION_COLUMN_INDEX:
                    cell = GetLocalizationCell(di);
                    break;

                case K_CHANNEL_COLUMN_INDEX:
                    cell = GetChannelsCell(scanningChannels);
                    break;
                case K_WARNING_COLUMN_INDEX:
                    cell = GetWarningCell();
                    break;
			}

			return cell;
		}

		public override object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			DI di = oJALBERIOGridRow.BoundItem as DI;
			JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> scanningChannels = m_ChannelDeployer.GetScanningChannels(di);
			object value = null;

			switch (column)
			{
				// Empty unless the DI is localized on the IOM; there, a UI destination shows "UI"
				// and every other destination shows "DI".
				case K_CHANNELTYPE_COLUMN_INDEX:
					{
						value = "";
						if (di.Localization == eObjectLocalization.IOM)
						{
							if (di.IOMDestinationChannel == eObjectType.UI)
							{
								value = "UI";
							}
							else
							{
								value = "DI";
							}
						}
					}
					break;
                case K_OBJECT_NAME_COLUMN_INDEX:
                    value = di.Name;
                    break;
                case K_LOCALIZATION_COLUMN_INDEX:
                    value = GetLocalizationValue(di);
                    break;
                case K_CHANNEL_COLUMN_INDEX:
                    // The channel at the DI's mapped index is resolved against the scanning
                    // channels that fill the channel combo.
                    value = GetUIChannel(scanningChannels, di.GetChannel(di.MappedChannelIndex));
                    break;
                case K_WARNING_COLUMN_INDEX:
                    value = GetWarningValue(GetChannelStatus(di));
                    break;
			}

			return value;
		}

        public override void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            // Calls arriving during DoLoadGrid or during an ongoing refresh are ignored.
            if (m_isUpdating == false)
            {
                m_isUpdating = true;
                base.RefreshRow(oJALBERIOGridRow);
                RefreshCell(oJALBERIOGridRow, K_LOCALIZATION_COLUMN_INDEX);
                // Channel type is refreshed with the device because its text depends on the DI's
                // localization and IOM destination.
                RefreshCell(oJALBERIOGridRow, K_CHANNELTYPE_COLUMN_INDEX);
                RefreshCell(oJALBERIOGridRow, K_CHANNEL_COLUMN_INDEX);
                m_isUpdating = false;
            }
        }
          
        internal override int GetChannelColumnIndex()
        {
            return K_CHANNEL_COLUMN_INDEX;
        }

        internal override void UpdateObjectStatus(BaseHwObj oObj, object value)
        {
            // Throws InvalidCastException if oObj is not a DI.
            pUpdateDIStatus((DI)oObj, value);
        }

        private void pUpdateDIStatus(DI oDI, object value)
        {
            int channelIndex = oDI.MappedChannelIndex;
            // Two cases: a UIChannel remaps the channel number, and any other value is taken as a
            // location name through ToString.
            if(value is UIChannel)
            {
                int channelnum = (value as UIChannel).NumChannel;
                UpdateObjectChannel(oDI, channelnum);
            }
            else
            {
                UpdateObjectLoacation(oDI, value.ToString());
            }
        }
    }
}
