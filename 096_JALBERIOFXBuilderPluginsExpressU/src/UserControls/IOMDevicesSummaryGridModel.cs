using System;
using System.Windows.Forms;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
    /// <summary>
    ///     A DataGridView Model that contains the model of a IOM and its information. This information is shown along together
    ///     with a checkbox that selects the device as active
    /// </summary>
    internal class IOMDevicesSummaryGridModel : BaseGridModel
    {
        #region Constant

        /// <summary>
        /// The iom number index
        /// </summary>
        private const int K_IOM_NUMBER_INDEX = 0;

        /// <summary>
        /// The iom number width
        /// </summary>
        private const int K_IOM_NUMBER_WIDTH = 50;

        /// <summary>
        /// The iom number caption
        /// </summary>
        private const string K_IOM_NUMBER_CAPTION = "#";

        /// <summary>
        /// The iom model index
        /// </summary>
        private const int K_IOM_MODEL_INDEX = 1;

        /// <summary>
        /// The iom model width
        /// </summary>
        private const int K_IOM_MODEL_WIDTH = 170;

        /// <summary>
        /// The iom model caption
        /// </summary>
        private const string K_IOM_MODEL_CAPTION = "Model";


        /// <summary>
        /// The iom address index
        /// </summary>
        private const int K_IOM_ADDRESS_INDEX = 2;

        /// <summary>
        /// The iom address width
        /// </summary>
        private const int K_IOM_ADDRESS_WIDTH = 80;

        /// <summary>
        /// The iom address caption
        /// </summary>
        private const string K_IOM_ADDRESS_CAPTION = "Address";

        /// <summary>
        /// The iom warning index
        /// </summary>
        private const int K_IOM_WARNING_INDEX = 3;

        /// <summary>
        /// The iom warning width
        /// </summary>
        private const int K_IOM_WARNING_WIDTH = 80;

        /// <summary>
        /// The iom warning caption
        /// </summary>
        private const string K_IOM_WARNING_CAPTION = "Status";


        /// <summary>
        /// The iom information index
        /// </summary>
        private const int K_IOM_INFO_INDEX = 4;

        /// <summary>
        /// The iom information width
        /// </summary>
        private const int K_IOM_INFO_WIDTH = 270;

        /// <summary>
        /// The iom information caption
        /// </summary>
        private const string K_IOM_INFO_CAPTION = "Description";

        #endregion

        public IOMDevicesSummaryGridModel(ExpressContext oContext, JALBERIOGrid oGrid)
            : base(oContext, oGrid, 5,
                new string[] { K_IOM_NUMBER_CAPTION, K_IOM_MODEL_CAPTION, K_IOM_ADDRESS_CAPTION, K_IOM_WARNING_CAPTION, K_IOM_INFO_CAPTION },
                new int[] { K_IOM_NUMBER_WIDTH, K_IOM_MODEL_WIDTH, K_IOM_ADDRESS_WIDTH, K_IOM_WARNING_WIDTH, K_IOM_INFO_WIDTH })
        {
            // One row per expansion module of the selected device; a null IOMs list leaves the
            // grid empty.
            DeviceIOMCouple deviceIOMCouple = oContext.SelectedDeviceIOM;
            if (deviceIOMCouple.IOMs != null)
            {
                foreach (IOMApplicationModel iomApp in deviceIOMCouple.IOMs)
                {
                    m_Grid.AddRow(null, iomApp);
                }
            }
        }

        /// <summary>
        ///     Gets the warning state of the specified address: an error if it is out of range or repeated
        /// </summary>
        /// <param name="address">The address.</param>
        /// <returns><c>eWarningState.Error</c> if the address is out of range or repeated; otherwise, <c>eWarningState.None</c>.</returns>
        protected eWarningState GetAddressStatus(int address)
        {
            // The address is an error when it falls outside 3 to 255 or when more than one row
            // holds it. The count includes the row that owns the address, so 1 is allowed: with
            // addresses 3, 5 and 5, both rows with 5 are flagged.
            int itemAddress;
            int countErrorAddresses = 0;
            bool hasValue = (address >= 3 && address <= 255);
            if (hasValue)
            {
                foreach (JALBERIOGridRow row in m_Grid.Rows)
                {
                    // Reads the address through GetValue, so the check uses the bound module's
                    // address and not the text shown in the cell.
                    itemAddress = Convert.ToInt32(GetValue(row, K_IOM_ADDRESS_INDEX));
                    if (itemAddress == address)
                    {
                        countErrorAddresses++;
                    }
                }

                // An out-of-range address skips the scan and stays in error.
                hasValue = countErrorAddresses <= 1;
            }

            if (!hasValue)
            {
                return eWarningState.Error;
            }

            return eWarningState.None;
        }
        public override JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle cellStyle = base.GetCellStyle(oJALBERIOGridRow, column);

            switch (column)
            {
                case K_IOM_ADDRESS_INDEX:
                case K_IOM_WARNING_INDEX:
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


            switch (column)
            {
                case K_IOM_ADDRESS_INDEX:
                    gridCell = new DataGridViewNumericCell(typeof(int));
                    break;
                case K_IOM_WARNING_INDEX:
                    gridCell = GetWarningCell();
                    break;
                default:
                    gridCell = new DataGridViewTextBoxCell();
                    break;
            }

            return gridCell;
        }

        /// <summary>
        ///     Gets the value of the specified <c>cell</c>
        /// </summary>
        /// <param name="oJALBERIOGridRow">The grid row.</param>
        /// <param name="column">The cell.</param>
        /// <returns>The value of the specified <c>cell</c></returns>
        public override object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            var iomApp = oJALBERIOGridRow.BoundItem as IOMApplicationModel;
            object value = null;

            switch (column)
            {
                case K_IOM_NUMBER_INDEX:
                    value = iomApp.Index;
                    break;
                case K_IOM_MODEL_INDEX:
                    value = iomApp.IOM.Model;
                    break;
                case K_IOM_ADDRESS_INDEX:
                    value = iomApp.IOMDevice.Address;
                    break;
                case K_IOM_WARNING_INDEX:
                    value = GetWarningValue(GetAddressStatus(iomApp.IOMDevice.Address));
                    break;
                case K_IOM_INFO_INDEX:
                    value = "";
                    break;
                default:
                    // Nothing to do
                    break;
            }

            return value;
        }
        /// <summary>
        /// Only the status cell is refreshed, and the address cell is left untouched. A change of
        /// one address can alter the status of other rows, but this refreshes only the row given.
        /// </summary>
        public override void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            if (this.m_isUpdating)
            {
                return;
            }

            this.m_isUpdating = true;

            this.RefreshCell(oJALBERIOGridRow, K_IOM_WARNING_INDEX);

            this.m_isUpdating = false;
        }


        /// <summary>
        /// True when the address is in range and at most one row in the grid holds it, so an
        /// address already present in one other row counts as taken.
        /// </summary>
        internal bool IsValidAddress(int address)
        {
            return GetAddressStatus(address) == eWarningState.None;
        }

        /// <summary>
        /// Stops at the first module whose address is out of range or repeated. An empty grid
        /// passes.
        /// </summary>
        internal bool ValidateAllAddress()
        {
            bool isValid = true;
            IOMApplicationModel iomApp;
            foreach (JALBERIOGridRow row in m_Grid.Rows)
            {
                iomApp = (IOMApplicationModel)row.BoundItem;

                if (!IsValidAddress(iomApp.IOMDevice.Address))
                {
                    isValid = false; break;
                }
            }
            return isValid;
        }
    }
}
