using System;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.LON.Control
{
    /// <summary>
    /// Extension of DataGridView to show a table that represents the points permitted by a device.
    /// </summary>
    public class DataGridViewPointFixedMap : DataGridViewPoint
    {
        /// <summary>
        /// Creates the default comparer, ascending on column 8
        /// </summary>
        /// <returns> column comparer </returns>
        protected override BaseRowComparer CreateDefaultRowComparer()
        {
            // Rows are sorted ascending by column index 8 when no column has been chosen.
            return new FixedMapRowComparer(SortOrder.Ascending, 8);
        }

        /// <summary>
        /// Creates a comparer sorting ascending on the given column
        /// </summary>
        /// <param name="nColumnIndex">Index of the column to sort on</param>
        protected override BaseRowComparer CreateRowComparer(int nColumnIndex)
        {
            return new FixedMapRowComparer(SortOrder.Ascending, nColumnIndex);
        }

        /// <summary>
        /// Initializes the control.
        /// </summary>
        protected override void InitControl()
        {
            // Skipped at design time so that the designer does not run the base setup or attach
            // the handlers.
            if (this.DesignMode) return;

            base.InitControl();

            CellEndEdit += new DataGridViewCellEventHandler(OnCellEndEdit);
            DataError += new DataGridViewDataErrorEventHandler(OnDataError);
        }

        private void OnCellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (LONPlugInFormController != null && LONPlugInFormController.Profile != null)
            {
                if (LONPlugInFormController.Profile.Type == JALBERIO.Common.Network.LON.eLONProfileType.FixedMap)
                {
                    // Column 0 holds the name, and only in FixedMap profiles does editing it
                    // forward the new value to the fixed controller.
                    if (e.ColumnIndex == 0)
                    {
                        DataGridViewRowFixedMap theRow = (DataGridViewRowFixedMap)Rows[e.RowIndex];
                        ((LONPlugInFormControllerFixed)LONPlugInFormController).UpdateName(theRow, (string)theRow.Cells[e.ColumnIndex].Value);
                    }
                }
            }
        }

        /// <summary>
        /// Handling DataError stops the grid from showing its default error dialog, and the bad
        /// value is ignored.
        /// </summary>
        private void OnDataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        /// <summary>
        /// Adds columns with the specific information of fixed profiles
        /// </summary>
        protected override void pAddOtherColumns()
        {
            // The first column instance is discarded, so only one Self Documentation column is
            // added.
            DataGridViewColumn oColumn = new DataGridViewColumn();

            oColumn = new DataGridViewColumn();
            oColumn.CellTemplate = new DataGridViewTextBoxCell();
            oColumn.HeaderText = "Self Documentation";
            oColumn.Name = "columnSelfDoc";
            oColumn.Resizable = DataGridViewTriState.True;
            oColumn.Width = 110;
            Columns.Add(oColumn);
        }
    }
}
