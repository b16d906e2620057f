/*
 * Binds a grid row to a UIBaseRowData item and keeps the row's second cell in step with it.
 * SetEnableRow colours that cell and sets whether it is read-only, and UpdateFromUI hands edited
 * text to the data item. UpdateFromObjectModel refreshes the data item and, when that reports a
 * change, writes the item's value into the cell. The write is moved onto the grid's thread through
 * Invoke when needed.
 */
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Utilities.DesignByContract;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Utilities;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView
{
    public class BACnetGridRow : JALBERIOGridRow
    {

        private delegate void cellValueUpdateCallBack(DataGridViewCell cell, string newValue);
        private bool _enableRow;

        public BACnetGridRow(JALBERIOGridRow oParentNode, object oItem)
            : base(oParentNode, oItem)
        {
            Check.Require(oItem is UIBaseRowData);
        }

        /// <summary>
        /// Enable / Disable the row
        /// </summary>
        public void SetEnableRow(bool enable)
        {
            _enableRow = enable;
            UIBaseRowData data = BoundItem as UIBaseRowData;

            // A non-commandable property stays light gray even when the row is enabled, so for
            // such properties only the read-only flag changes.
            Color highlight_clr = data.BACnetProperty.CommissioningQualifiers.IsCommandable ? Color.White : Color.LightGray;
            
            Color updated_clr = enable ? highlight_clr : Color.LightGray;
            DataGridViewCell cell = Cells[1] as DataGridViewCell;
            DataGridViewCellStyle style = cell.Style;
            style.BackColor = updated_clr;

      
            cell.ReadOnly = !_enableRow;
        }

        /// <summary>
        /// Returns the value last passed to SetEnableRow, which is false until that is first
        /// called.
        /// </summary>
        public bool DisableRow
        {
            get { return _enableRow; }
        }

        public UIBaseRowData UIBaseRowData { get { return base.BoundItem as UIBaseRowData; } }

        public virtual string UpdateFromUI(string newValue)
        {
            string errMsg = UIBaseRowData.UpdateFromUI(newValue);
            return errMsg;
        }

        public bool UpdateFromObjectModel()
        {
            bool isUpdated = false;
            isUpdated = this.UIBaseRowData.UpdateFromObjectModel();
            // Skipped when the row is not in a grid, since the callback reads DataGridView.
            if (isUpdated && this.DataGridView != null)
            {
                this._cellValueUpdateCallBack(this.Cells[1] as DataGridViewCell, this.UIBaseRowData.Value());
            }
            return isUpdated;
        }

        private void _cellValueUpdateCallBack(DataGridViewCell cell, string newValue)
        {
            if (this.DataGridView.InvokeRequired)
            {
                // Runs this method again on the grid's thread, where InvokeRequired is false.
                this.DataGridView.Invoke(new cellValueUpdateCallBack(this._cellValueUpdateCallBack), cell, newValue);
            }
            else
            {
                // A cell being edited keeps the user's text instead of being overwritten by the
                // model value.
                if (!cell.IsInEditMode)
                {
                    cell.Value = newValue;
                }
            }
        }

    }
}
