/*
 * Shows digital output objects as a grid with four columns: object name, device location, channel
 * and status. DoLoadGrid sorts the objects and adds one row for each, nesting child objects under
 * the parent row before them. The grid then asks GetGridCell, GetCellStyle and GetValue for each
 * cell. Edits come back through UpdateObjectStatus as either a new channel or a new location. The
 * shared m_isUpdating flag makes RefreshRow return at once during loading and during its own
 * refresh, so nested refreshes are skipped.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Devices;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
    internal class DOGridModel : HwBaseGridModel
    {
        /// <summary>
        /// The object name column index
        /// </summary>
        private readonly int K_OBJECT_NAME_COLUMN_INDEX = 0;

        /// <summary>
        /// The localization column index
        /// </summary>
        private readonly int K_LOCALIZATION_COLUMN_INDEX = 1;

        /// <summary>
        /// The channel column index
        /// </summary>
        private readonly int K_CHANNEL_COLUMN_INDEX = 2;

        /// <summary>
        /// The warning column index
        /// </summary>
        private readonly int K_WARNING_COLUMN_INDEX = 3;

        /// <summary>
        /// Initializes a new instance of the <see cref="DOGridModel" /> class.
        /// </summary>
        public DOGridModel(ExpressContext oContext, JALBERIOGrid oGrid) : base(oContext, oGrid,
            4, new string[] { "Object Name", "Device", "Channel Number", "Status" },
            new int[] { 170, 160, 110, 40 }, eChannelType.Digital, eChannelDirection.Output, 3)
        {
        }

        protected override void DoLoadGrid(HwObjectsContainer hwObjectsContainer)
        {
            // While this flag is set, any RefreshRow call made during loading returns without
            // doing anything.
            m_isUpdating = true;

            // The DOs are copied into a new List so that sorting reorders only this local list.
            var targetObjects = new List<BaseHwObj>(new ReadOnlyList<BaseHwObj>(hwObjectsContainer.DOs));
            // The nesting loop below depends on this order placing each parent's children directly
            // after the parent.
            targetObjects.Sort(new RowComparer(targetObjects, m_ChannelDeployer));

            JALBERIOGridRow lastRow = null;
            foreach (DO oDO in targetObjects)
            {
                // A DO with children becomes the parent for the rows that follow; a DO that is
                // not a child resets the parent, so the children after a parent are nested.
                JALBERIOGridRow currentRow = m_Grid.AddRow(lastRow, oDO);
                // A child matches neither branch, so lastRow stays the same and each child that
                // follows attaches to the same parent row.
                if (oDO.HasChildren)
                {
                    lastRow = currentRow;
                }
                else if (!oDO.IsChild)
                {
                    lastRow = null;
                }
            }

            m_isUpdating = false;
        }

        public override JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            var oDO = (DO)oJALBERIOGridRow.BoundItem;
            JALBERIOGridCellStyle cellStyle = base.GetCellStyle(oJALBERIOGridRow, column);

            // Column 0 keeps the base style. Columns 1 and 2 get the combo style, and only the
            // channel column is centred. The status column is styled as editable and centred.
            switch (column)
            {
                case 1:
                case 2:
                    SetComboStyle(cellStyle, oJALBERIOGridRow.Cells[column]);
                    if (column == 2)
                    {
                        cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    }
                    break;
                case 3:
                    SetEditableStyle(cellStyle);
                    cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    break;
                default:
                    // Nothing to do
                    break;
            }

            return cellStyle;
        }
        public override DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            DataGridViewCell gridCell = null;
            var oDO = oJALBERIOGridRow.BoundItem as DO;
            // These are the channels the deployer offers for this DO. Only the channel column uses
            // them.
            var channels = m_ChannelDeployer.GetScanningChannels(oDO);

            switch (column)
            {
                case 0:
                    gridCell = new JALBERIOTreeGridCell();
                    break;
                case 1:
                    gridCell = this.GetLocalizationCell(oDO);
                    break;
                case 2:
                    // Child rows and DOs with a fixed channel get a plain text cell, so no channel
                    // list is offered for them.
                    if (oDO.IsChild || oDO.HasFixedChannel)
                    {
                        gridCell = new DataGridViewTextBoxCell();
                    }
                    else
                    {
                        gridCell = new DataGridViewComboBoxCell();
                        var comboCell = (DataGridViewComboBoxCell)gridCell;

                        // A parent offers only the leading entries of the list. For example, with
                        // 8 channels and 2 children, channels[0] to channels[5] are added. If
                        // there are more children than channels, the count is negative and nothing
                        // is added.
                        if (oDO.HasChildren)
                        {
                            var numberOfChannels = channels.Count - oDO.CountChildren;
                            for (int i = 0; i < numberOfChannels; i++)
                            {
                                comboCell.Items.Add(new UIChannel(channels[i]));
                            }
                        }
                        else
                        {
                            foreach (var channel in channels)
                            {
                                comboCell.Items.Add(new UIChannel(channel));
                            }
                        }
                    }
                    break;
                case 3:
                    gridCell = GetWarningCell();
                    break;
                default:
                    // Nothing to do
                    break;
            }

            return gridCell;
        }

        public override object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            var oDO = oJALBERIOGridRow.BoundItem as DO;

            var channels = m_ChannelDeployer.GetScanningChannels(oDO);
            object cellValue = null;
            switch (column)
            {
                case 0:
                    // Indicar el nombre del objeto seleccionado
                    cellValue = oDO.IsChild ? "" : oDO.Name;
                    break;
                case 1:
                    cellValue = oDO.IsChild ? "" : this.GetLocalizationValue(oDO);
                    break;
                case 2:
                    // The channel the DO is mapped to is matched against the scanning list to give
                    // the value shown in the channel column.
                    cellValue = GetUIChannel(channels, oDO.GetChannel(oDO.MappedChannelIndex));
                    break;

                case 3:
                    // The status column shows the warning produced from the DO's channel status.
                    cellValue = GetWarningValue(GetChannelStatus(oDO));
                    break;
                default:
                    // Nothing to do
                    break;
            }

            return cellValue;
        }
        public override void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            // This guard stops refreshes from re-entering: a refresh started while one is running,
            // or while loading, returns immediately.
            if (this.m_isUpdating)
            {
                return;
            }

            this.m_isUpdating = true;

            base.RefreshRow(oJALBERIOGridRow);
            this.RefreshCell(oJALBERIOGridRow, K_LOCALIZATION_COLUMN_INDEX);
            this.RefreshCell(oJALBERIOGridRow, K_CHANNEL_COLUMN_INDEX);

            var oDO = oJALBERIOGridRow.BoundItem as DO;
            // After a parent changes, the channel value of every child row in the whole grid is
            // recomputed, not just the children of this parent. Any RefreshRow triggered by
            // setting these values returns early because the flag is still set.
            if (oDO.HasChildren)
            {
                foreach (JALBERIOGridRow subRow in this.m_Grid.Rows)
                {
                    var row = subRow.BoundItem as DO;
                    if (row.IsChild)
                    {
                        subRow.Cells[K_CHANNEL_COLUMN_INDEX].Value = GetValue(subRow, K_CHANNEL_COLUMN_INDEX);
                    }
                }
            }
            this.m_isUpdating = false;
        }

        internal override int GetChannelColumnIndex()
        {
            return K_CHANNEL_COLUMN_INDEX;
        }

        internal override void UpdateObjectStatus(BaseHwObj oObj, object value)
        {
            // The object must be a DO; any other type throws InvalidCastException at this cast.
            this.pUpdateDOStatus((DO)oObj, value);
        }


        private void pUpdateDOStatus(DO oDO, object value)
        {
            // A UIChannel value comes from the channel combo and updates the mapped channel. Any
            // other value is treated as location text through ToString.
            if (value as UIChannel != null)
            {
                int numChannel = (value as UIChannel).NumChannel;
                this.UpdateObjectChannel(oDO, numChannel);
                return;
            }



            UpdateObjectLoacation(oDO, value.ToString());
        }
    }
}
