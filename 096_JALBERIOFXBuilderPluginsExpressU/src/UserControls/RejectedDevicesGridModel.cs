using System.Windows.Forms;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
    /// <summary>
    ///     A DataGridView Model that contains the models of several rejected devices and their filter reason. This information
    ///     is shown in a DataGridView
    /// </summary>
    internal class RejectedDevicesGridModel : BaseGridModel
    {
        #region Constants

        /// <summary>
        /// The reason column caption
        /// </summary>
        private const string K_REASON_COLUMN_CAPTION = "Reason";

        /// <summary>
        /// The device column caption
        /// </summary>
        private const string K_DEVICE_COLUMN_CAPTION = "Device";

        /// <summary>
        /// The iom column caption
        /// </summary>
        private const string K_IOM_COLUMN_CAPTION = "XM Expansion";

        /// <summary>
        /// The reason column width
        /// </summary>
        private const int K_REASON_COLUMN_WIDTH = 550;

        /// <summary>
        /// The device column width
        /// </summary>
        private const int K_DEVICE_COLUMN_WIDTH = 180;

        /// <summary>
        /// The iom column width
        /// </summary>
        private const int K_IOM_COLUMN_WIDTH = 170;

        /// <summary>
        /// The device column index
        /// </summary>
        private const int K_DEVICE_COLUMN_INDEX = 0;

        /// <summary>
        /// The iom column index
        /// </summary>
        private const int K_IOM_COLUMN_INDEX = 1;

        /// <summary>
        /// The reason column index
        /// </summary>
        private const int K_REASON_COLUMN_INDEX = 2;

        #endregion

        public RejectedDevicesGridModel(ExpressContext oContext, JALBERIOGrid oGrid)
            : base(oContext, oGrid, 3, new string[] { K_DEVICE_COLUMN_CAPTION, K_IOM_COLUMN_CAPTION, K_REASON_COLUMN_CAPTION },
                new int[] { K_DEVICE_COLUMN_WIDTH, K_IOM_COLUMN_WIDTH, K_REASON_COLUMN_WIDTH })
        {

            // One row per rejected device, in the order the context returns them.
            var rejectedDevices = oContext.RejectedDevices;

            foreach (IExclusionInfo exclusionInfo in rejectedDevices)
            {
                m_Grid.AddRow(null, exclusionInfo);
            }

            //Metodo para cambiar la alineacion el HeaderText 
            m_Grid.InnerGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
        }
        public override JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle cellStyle = base.GetCellStyle(oJALBERIOGridRow, column);
            return cellStyle;
        }
        public override DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            DataGridViewCell gridCell = null;

            switch (column)
            {
                case K_REASON_COLUMN_INDEX:
                    // The reason column uses a file selection cell with its button shown, and
                    // other columns get plain text.
                    gridCell = new DataGridViewFileSelectionCell() { ButtonVisible = true };
                    break;
                default:
                    gridCell = new DataGridViewTextBoxCell();
                    break;
            }

            return gridCell;
        }

        public override object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            var foundDevice = oJALBERIOGridRow.BoundItem as IExclusionInfo;
            object value = null;
            switch (column)
            {
                case K_DEVICE_COLUMN_INDEX:
                    // Shows the device as its name and firmware version, as in "Name - Version".
                    value = foundDevice.DeviceIOMCouple.FxDevice.Name + " - " + foundDevice.DeviceIOMCouple.FxDevice.FWVersion;
                    break;
                case K_IOM_COLUMN_INDEX:
                    value = foundDevice.DeviceIOMCouple.IOMCombination;
                    break;
                case K_REASON_COLUMN_INDEX:
                    value = foundDevice.ExclusionReason;
                    break;
                default:
                    break;
            }

            return value;
        }
    }
}
