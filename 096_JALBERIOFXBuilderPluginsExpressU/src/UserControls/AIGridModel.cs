/*
 * Drives the grid of analog input objects. It loads the container's AIs as rows in RowComparer
 * order, then answers each row's cell-type, style and value requests for seven columns: name,
 * sensor type, units, device, channel type, channel number and status. Cell choices and values
 * come from the object's scanning channels, supplied by the shared ChannelsDeployer, so the
 * channel and sensor-type combos follow the object's current location. Edits come back through
 * UpdateObjectStatus, which sends a chosen sensor, channel or location to the matching
 * HwBaseGridModel helper.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
    internal class AIGridModel : HwBaseGridModel
    {
        /// <summary>
        /// Column positions; they must stay in the same order as the caption and width arrays
        /// passed in the constructor, and the warning index must stay last because the column count
        /// is derived from it (6 + 1 = 7).
        /// </summary>
        private const int K_OBJECT_NAME_COLUMN_INDEX = 0;
        private const int K_SENSOR_TYPE_COLUMN_INDEX = 1;
        private const int K_UNITS_COLUMN_INDEX = 2;
        private const int K_LOCALIZATION_COLUMN_INDEX = 3;
        private const int K_CHANNELTYPE_COLUMN_INDEX = 4;
        private const int K_CHANNEL_COLUMN_INDEX = 5;
        private const int K_WARNING_COLUMN_INDEX = 6;

        /// <summary>
        /// Passes Analog/Input as the channel kind and the status column index so the base can
        /// refresh that column on every row; the base constructor also loads the rows through
        /// DoLoadGrid before this constructor's empty body runs.
        /// </summary>
        public AIGridModel(ExpressContext oContext, JALBERIOGrid oGrid)
            : base(oContext, oGrid, K_WARNING_COLUMN_INDEX+1, new string[]{
                K_OBJECT_NAME_COLUMN_CAPTION,
                K_SENSOR_TYPE_COLUMN_CAPTION,
                K_UNITS_COLUMN_CAPTION,
                K_LOCALIZATION_COLUMN_CAPTION,
                K_CHANNELTYPE_COLUMN_CAPTION,
                K_CHANNEL_COLUMN_CAPTION,
                K_WARNING_COLUMN_CAPTION}, 
                new int[]{
                    K_OBJECT_NAME_COLUMN_WIDTH,
                    K_SENSOR_TYPE_COLUMN_WIDTH,
                    K_UNITS_COLUMN_WIDTH,
                    K_LOCALIZATION_COLUMN_WIDTH,
                    K_CHANNELTYPE_COLUMN_WIDTH,
                    K_CHANNEL_COLUMN_WIDTH,
                    K_WARNING_COLUMN_WIDTH
                },
                eChannelType.Analog, eChannelDirection.Input, K_WARNING_COLUMN_INDEX) { }

        protected override void DoLoadGrid(HwObjectsContainer hwObjectsContainer)
        {
            // While the flag is set, RefreshRow returns without doing anything, so adding rows
            // triggers no refreshes.
            m_isUpdating = true;
            // Copies the AIs into a List so they can be sorted in place; RowComparer is given this
            // same list to look up each object's position.
            List<BaseHwObj> hwObjs = new List<BaseHwObj>(new ReadOnlyList<BaseHwObj>(hwObjectsContainer.AIs));
            hwObjs.Sort(new RowComparer(hwObjs, m_ChannelDeployer));
            foreach (AI oAi in hwObjs)
            {
                // Each row is bound to its AI, which GetGridCell and GetValue read back through
                // BoundItem.
                m_Grid.AddRow(null, oAi);
            }
            m_isUpdating = false;
        }

        #region BaseGridModel Methods

        /// <summary>
        /// Gets the DataGridView item style
        /// </summary>
        public override JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle cellStyle = base.GetCellStyle(oJALBERIOGridRow, column);

            // Combo-capable columns get the editable style only when their combo holds more than
            // one choice (see SetComboStyle); plain text columns are just centred.
            switch (column)
            {
                case K_SENSOR_TYPE_COLUMN_INDEX:
                case K_LOCALIZATION_COLUMN_INDEX:
                case K_CHANNEL_COLUMN_INDEX:
                    SetComboStyle(cellStyle, oJALBERIOGridRow.Cells[column]);
                    if (column == K_CHANNEL_COLUMN_INDEX)
                    {
                        cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    }
                    break;
                case K_OBJECT_NAME_COLUMN_INDEX:
                case K_UNITS_COLUMN_INDEX:
                case K_CHANNELTYPE_COLUMN_INDEX:
                    cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    break;
                case K_WARNING_COLUMN_INDEX:
                    SetEditableStyle(cellStyle);
                    cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    break;
            }
            return cellStyle;
        }

        public override DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            AI oAi = oJALBERIOGridRow.BoundItem as AI;

            // Computed once and shared by the channel and sensor-type cells, since both depend on
            // where the object is placed.
            IEnumerable scanningChannels = m_ChannelDeployer.GetScanningChannels(oAi);
            DataGridViewCell cell = null;
            switch (column)
            {
                case K_OBJECT_NAME_COLUMN_INDEX:
                    cell = new JALBERIOTreeGridCell(null);
                    break;
                case K_LOCALIZATION_COLUMN_INDEX:
                    cell = GetLocalizationCell(oAi);
                    break;
                case K_CHANNEL_COLUMN_INDEX:
                    cell = GetChannelsCell(scanningChannels);
                    break;
                case K_SENSOR_TYPE_COLUMN_INDEX:
                    cell = GetSetupCell(oAi, scanningChannels);
                    break;
                case K_UNITS_COLUMN_INDEX:
                case K_CHANNELTYPE_COLUMN_INDEX:
                    cell = new DataGridViewTextBoxCell();
                    break;
                case K_WARNING_COLUMN_INDEX:
                    cell = GetWarningCell();
                    break;
            }
            return cell;
        }

        public override object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            AI oAi = oJALBERIOGridRow.BoundItem as AI;
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> scanningChannels = m_ChannelDeployer.GetScanningChannels(oAi);
            List<IExternalDeviceType> validSetups = GetValidSetups(oAi, scanningChannels);
            object val = null;
            switch (column)
            {
                case K_CHANNELTYPE_COLUMN_INDEX:
                    val = "";

                    // Only an object on an IOM whose destination is ThirdState shows "UI"; device
                    // objects and other destinations show an empty string.
                    if (oAi.Localization == eObjectLocalization.IOM && oAi.IOMDestinationChannel == eObjectType.ThirdState)
                    {
                        val = "UI";
                    }
                    break;
                case K_OBJECT_NAME_COLUMN_INDEX:
                    val = oAi.Name;
                    break;
                case K_LOCALIZATION_COLUMN_INDEX:
                    val = GetLocalizationValue(oAi);
                    break;
                case K_CHANNEL_COLUMN_INDEX:
                    // Returns a UIChannel wrapper rather than a number, so the value equals one of
                    // the combo items built by GetChannelsCell.
                    val = GetUIChannel(scanningChannels, oAi.GetChannel(oAi.MappedChannelIndex));
                    break;
                case K_SENSOR_TYPE_COLUMN_INDEX:
                    // Reading this value may change the object: if its stored sensor is not valid
                    // for the current channel, GetSetupValue writes back the first valid one.
                    val = GetSetupValue(oAi, validSetups);
                    break;
                case K_UNITS_COLUMN_INDEX:
                    val = oAi.Unit;
                    break;
                case K_WARNING_COLUMN_INDEX:
                    val = GetWarningValue(GetChannelStatus(oAi));
                    break;

            }
            return val;
        }

        public override void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            // Calls made while the grid is loading or another refresh is running are ignored.
            if (!m_isUpdating)
            {
                m_isUpdating = true;
                // The base recomputes the status column of every row; the four columns below
                // depend on location and channel, so they are rebuilt for this row only.
                base.RefreshRow(oJALBERIOGridRow);
                RefreshCell(oJALBERIOGridRow, K_LOCALIZATION_COLUMN_INDEX);
                RefreshCell(oJALBERIOGridRow, K_CHANNEL_COLUMN_INDEX);
                RefreshCell(oJALBERIOGridRow, K_CHANNELTYPE_COLUMN_INDEX);
                RefreshCell(oJALBERIOGridRow, K_SENSOR_TYPE_COLUMN_INDEX);
                m_isUpdating = false;
            }
        }

        internal override int GetChannelColumnIndex()
        {
            return K_CHANNEL_COLUMN_INDEX;
        }
        #endregion

        internal override void UpdateObjectStatus(BaseHwObj oObj, object value)
        {
            pUpdateAIStatus((AI) oObj, value);
        }

        private void pUpdateAIStatus(AI oAI, object value)
        {
            // The value's type tells which column was edited: a sensor comes from the sensor-type
            // combo, a UIChannel from the channel combo, and anything else is taken as a location
            // label.
            if (value is IAnalogExternalDeviceType)
            {
                // Channel type has been changed
                IAnalogExternalDeviceType devType = (IAnalogExternalDeviceType)value;

                // The sensor value is built from the setup's type so it can be checked against the
                // device below.
                IType type = oAI.GetSetup(oAI.MappedChannelIndex).Type;
                IEnumValue sensor = (IEnumValue) type.CreateValue(devType.FwId);
                oAI.SetSetup(oAI.MappedChannelIndex, devType.FwId);

                // A sensor the device accepts leaves the device selectable; otherwise IsIOMFixed
                // is set, and GetLocalizationCell then drops the device from the location choices.
                if (m_context.IsDeviceValidSetup(eChannelType.Analog, eChannelDirection.Input, sensor))
                {
                    oAI.IsIOMFixed = false;
                }
                else
                {
                    oAI.IsIOMFixed = true;
                }
            }
            else if (value is UIChannel)
            {
                // Channel number has been changed
                int numChannel = ((UIChannel)value).NumChannel;
                UpdateObjectChannel(oAI, numChannel);
            }
            else
            {
                // A label containing "#", such as "X #2", selects an IOM in UpdateObjectLoacation;
                // any other label moves the object to the device.
                UpdateObjectLoacation(oAI, value.ToString());
            }
        }

    }
}
