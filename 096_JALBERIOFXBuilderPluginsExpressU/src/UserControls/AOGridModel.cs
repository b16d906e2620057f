/*
 * Presents analog output hardware objects as a five-column grid: name, actuator type, device,
 * channel number and status. DoLoadGrid sorts the container's AO list with the base RowComparer
 * and adds one top-level row per object. For each row, GetGridCell picks the cell kind and
 * GetValue the content, and both work from the channels the channel deployer scans for that AO.
 * The m_isUpdating flag is shared by DoLoadGrid and RefreshRow so that refreshes requested during
 * loading or during another refresh are skipped. Values passed to UpdateObjectStatus are routed by
 * runtime type to a setup, channel or location change.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.FXBuilder.Express.Server;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Utilities.Collections.Generics;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
	 class AOGridModel : HwBaseGridModel
	{
		 /// <summary>
		 /// Column positions; they must follow the order of the header names and widths given to
		 /// the base constructor.
		 /// </summary>
		 private const int K_OBJECT_NAME_COLUMN_INDEX = 0;
		 private const int K_ACTUATOR_TYPE_COLUMN_INDEX = 1;
		 private const int K_LOCALIZATION_COLUMN_INDEX = 2;
		 private const int K_CHANNEL_COLUMN_INDEX = 3;
		 private const int K_WARNING_COLUMN_INDEX = 4;

		 public AOGridModel(ExpressContext oContext, JALBERIOGrid oGrid)
			 : base(oContext, oGrid, 5,
				 new string[] { "Object Name", "Actuator Type", "Device", "Channel Number", "Status" },
				 new int[] { 170, 160, 160, 110, 40 },
				 eChannelType.Analog, eChannelDirection.Output, 4)
		 {
		 }

		 protected override void DoLoadGrid(HwObjectsContainer hwObjectsContainer)
		 {
			 // While this is true, RefreshRow returns without work, so rows being added are not
			 // refreshed one by one.
			 m_isUpdating = true;

			 // 1st we sort the list
			 List<BaseHwObj> orderedAoList = new List<BaseHwObj>((new ReadOnlyList<BaseHwObj>(hwObjectsContainer.AOs)));
			 orderedAoList.Sort(new HwBaseGridModel.RowComparer(orderedAoList, m_ChannelDeployer));

			 // we now can add all rows
			 foreach (AO ao in orderedAoList)
			 {
				 // A null parent makes every AO a top-level row.
				 m_Grid.AddRow(null, ao);
			 }

			 m_isUpdating = false;
		 }
		 public override JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
		 {
			 JALBERIOGridCellStyle cellStyle = base.GetCellStyle(oJALBERIOGridRow, column);

			 switch (column)
			 {
				 // The three combo columns share combo styling, and only the numeric channel
				 // column is also centred.
				 case K_ACTUATOR_TYPE_COLUMN_INDEX:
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

			 AO ao = oJALBERIOGridRow.BoundItem as AO;
			 // Computed once per call and shared by the actuator-type and channel cells, though
			 // other columns ignore it.
			 IEnumerable scanningChannels = m_ChannelDeployer.GetScanningChannels(ao);

			 switch (column)
			 {
				 case K_OBJECT_NAME_COLUMN_INDEX:
					 cell = new JALBERIOTreeGridCell();
					 break;
				 case K_LOCALIZATION_COLUMN_INDEX:
					 cell = GetLocalizationCell(ao);
					 break;
				 case K_ACTUATOR_TYPE_COLUMN_INDEX:
					 cell = GetSetupCell(ao, scanningChannels);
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
			 AO ao = oJALBERIOGridRow.BoundItem as AO;
			 JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> scanningChannels = m_ChannelDeployer.GetScanningChannels(ao);
			 // Valid setups feed only the actuator-type value, but they are computed on every
			 // call.
			 List<IExternalDeviceType> validSetups = GetValidSetups(ao, scanningChannels);

			 object value = null;

			 switch (column)
			 {
				 case K_OBJECT_NAME_COLUMN_INDEX:
					 value = ao.Name;
					 break;
				 case K_LOCALIZATION_COLUMN_INDEX:
					 value = GetLocalizationValue(ao);
					 break;
				 case K_ACTUATOR_TYPE_COLUMN_INDEX:
					 value = GetSetupValue(ao, validSetups);
					 break;
				 case K_CHANNEL_COLUMN_INDEX:
					 // The channel at the AO's mapped index is resolved against the scanning
					 // channels, the same list that fills the channel combo.
					 value = GetUIChannel(scanningChannels, ao.GetChannel(ao.MappedChannelIndex));
					 break;
				 case K_WARNING_COLUMN_INDEX:
					 value = GetWarningValue(GetChannelStatus(ao));
					 break;
			 }

			 return value;
		 }

		 public override void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
		 {
			 // Calls that arrive during DoLoadGrid or during an ongoing refresh are ignored.
			 if(m_isUpdating == false)
			 {
				 m_isUpdating = true;
				 base.RefreshRow(oJALBERIOGridRow);
				 // After the base refresh, the device, channel and actuator-type cells are
				 // recomputed explicitly, in that order.
				 RefreshCell(oJALBERIOGridRow, K_LOCALIZATION_COLUMN_INDEX);
				 RefreshCell(oJALBERIOGridRow, K_CHANNEL_COLUMN_INDEX);
				 RefreshCell(oJALBERIOGridRow, K_ACTUATOR_TYPE_COLUMN_INDEX);
				 m_isUpdating = false;
			 }
		 }

		 internal override int GetChannelColumnIndex()
		 {
			 return K_CHANNEL_COLUMN_INDEX;
		 }

		 internal override void UpdateObjectStatus(BaseHwObj oObj, object value)
		 {
			 // Throws InvalidCastException if oObj is not an AO.
			 pUpdateAOStatus((AO)oObj, value);
		 }

		 private void pUpdateAOStatus(AO oAO, object value)
		 {

			 int channelIndex = oAO.MappedChannelIndex;
			 // Three cases, checked in order: an analog device type changes the setup, a UIChannel
			 // changes the mapped channel, and any other value is taken as a location name through
			 // ToString.
			 if (value is IAnalogExternalDeviceType)
			 {
				 IAnalogExternalDeviceType externalDevice = (IAnalogExternalDeviceType)value;
				 JALBERIO.Common.Types.IType type = oAO.GetSetup(channelIndex).Type;
				 // The firmware id is wrapped as an enum value of the current setup's type only to
				 // test it against the context below.
				 JALBERIO.Common.Types.IEnumValue ioSetupTypeSetup = (JALBERIO.Common.Types.IEnumValue)type.CreateValue(externalDevice.FwId);
				 oAO.SetSetup(channelIndex, externalDevice.FwId);
				 // IsIOMFixed is cleared when the context accepts this setup for an analog output
				 // and set otherwise.
				 if (m_context.IsDeviceValidSetup(eChannelType.Analog, eChannelDirection.Output, ioSetupTypeSetup))
				 {
					 oAO.IsIOMFixed = false;
				 }
				 else
				 {
					 oAO.IsIOMFixed = true;
				 }
			 }
			 else if (value is UIChannel)
			 {
				 int channelnum = (value as UIChannel).NumChannel;
				 UpdateObjectChannel(oAO, channelnum);
			 }
			 else
			 {
				 UpdateObjectLoacation(oAO, value.ToString());
			 }
		 }
	}
}
